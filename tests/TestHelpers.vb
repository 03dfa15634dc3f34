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
End Module
