<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the form the way Sub Main does, on a fresh global state, and reaches the controls'
''' input events and the form's handlers as the running program does.
''' </summary>
Friend Module TestHelpers
    ''' <summary>
    ''' These flags find instance members whatever their visibility, including protected On...
    ''' methods.
    ''' </summary>
    Private Const AnyMember As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public

    Friend Function DataFile(ByVal name As String) As String
        ' Test data is read from the data folder beside the test assembly.
        Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name)
    End Function

    Friend Function StartForm(ByVal model As String, Optional ByVal plotType As enumFieldPlotType = enumFieldPlotType.Normal, Optional ByVal statusText As String = "", Optional ByVal infoText As String = "", Optional ByVal relevantValue As Double = Double.MinValue, Optional ByVal beforeShow As Action(Of FrmDisplay) = Nothing) As FrmDisplay
        MainFEMAnalyser.Acc = 1000000.0
        MainFEMAnalyser.FEMVersion = "1.0.0.0"
        MainFEMAnalyser.Model = Nothing
        MainFEMAnalyser.Savedplots = New CBSavedPlot(999) {}
        Dim form As New FrmDisplay(model, False, False, plotType, statusText, infoText, relevantValue)
        ' beforeShow runs before Show, so handlers attached there see the events raised while the
        ' form loads.
        If beforeShow IsNot Nothing Then beforeShow(form)
        form.Show()
        ' DoEvents lets the form's load and first paint run before the test goes on.
        Application.DoEvents()
        Return form
    End Function

    Friend Function NewFolder() As String
        ' A GUID makes each folder unique; callers delete it themselves.
        Dim folder = Path.Combine(Path.GetTempPath(), "femtest" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Friend Function LoadModel(ByVal name As String) As CBGlobal
        MainFEMAnalyser.Acc = 1000000.0
        MainFEMAnalyser.Model = New CBFEMAGReader(DataFile(name)).GlobalData
        Return MainFEMAnalyser.Model
    End Function

    ''' <summary>Calls a control's protected On... event method, as a real input event would.</summary>
    Friend Sub Fire(ByVal target As Object, ByVal method As String, ByVal args As EventArgs)
        ' The method is found by name and by the exact runtime type of args, so args must have the
        ' type the On... method declares.
        target.GetType().GetMethod(method, AnyMember, Nothing, {args.GetType()}, Nothing).Invoke(target, {args})
    End Sub

    Friend Function CallPrivate(ByVal target As Object, ByVal method As String, ParamArray args() As Object) As Object
        ' The method is looked up by name alone, and args are passed in order.
        Return target.GetType().GetMethod(method, AnyMember).Invoke(target, args)
    End Function

    Friend Sub PressEnter(ByVal box As ToolStripTextBox, ByVal text As String)
        box.Text = text
        ' Chr(Keys.Return) is character 13, the Enter key, which the text box handler reacts to.
        Fire(box, "OnKeyPress", New KeyPressEventArgs(Chr(Keys.Return)))
    End Sub

    ''' <summary>Runs action on the next modal dialog that opens over the form.</summary>
    Friend Sub WhenDialogOpens(ByVal action As Action(Of Form))
        ' A forms timer ticks on the UI thread, so it still fires while a modal dialog runs its
        ' own message loop.
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If Not TypeOf f Is FrmDisplay Then
                                           ' The timer stops before acting, so the action runs
                                           ' once, on the first open form that is not the main
                                           ' form.
                                           timer.Stop()
                                           action(f)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        timer.Start()
    End Sub

    Friend Function CountPixels(ByVal form As FrmDisplay, ByVal area As Rectangle, ByVal match As Func(Of Color, Boolean)) As Integer
        Dim count = 0
        Using picture = CType(form.Get_Picture(), Bitmap)
            ' Reads pixel by pixel over the area, which must lie inside the view's picture.
            For x = area.Left To area.Right - 1
                For y = area.Top To area.Bottom - 1
                    If match(picture.GetPixel(x, y)) Then count += 1
                Next
            Next
        End Using
        Return count
    End Function

    Friend Function PlotOf(ByVal type As PlotTypes) As IBPlot
        For Each plot As IBPlot In MainFEMAnalyser.Model.DrawObjects
            ' Returns the first plot of that type, or Nothing when there is none; the global Model
            ' must be set.
            If plot.TypeOfPlot = type Then Return plot
        Next
        Return Nothing
    End Function
End Module
