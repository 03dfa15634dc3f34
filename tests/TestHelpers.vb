<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the form the way Sub Main does, on a fresh global state.
''' </summary>
Friend Module TestHelpers
    Friend Function DataFile(ByVal name As String) As String
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    Friend Function StartForm(ByVal model As String, Optional ByVal plotType As enumFieldPlotType = enumFieldPlotType.Normal, Optional ByVal statusText As String = "", Optional ByVal infoText As String = "", Optional ByVal relevantValue As Double = Double.MinValue) As FrmDisplay
        MainFEMAnalyser.Acc = 1000000.0
        MainFEMAnalyser.Model = Nothing
        MainFEMAnalyser.Savedplots = New CBSavedPlot(999) {}
        Dim form As New FrmDisplay(model, False, False, plotType, statusText, infoText, relevantValue)
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    ''' <summary>Calls a control's protected On... event method, as a real input event would.</summary>
    Friend Sub Fire(ByVal target As Object, ByVal method As String, ByVal args As EventArgs)
        target.GetType().GetMethod(method, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, {args.GetType()}, Nothing).Invoke(target, {args})
    End Sub

    Friend Sub PressEnter(ByVal box As ToolStripTextBox, ByVal text As String)
        box.Text = text
        Fire(box, "OnKeyPress", New KeyPressEventArgs(Chr(Keys.Return)))
    End Sub
End Module
