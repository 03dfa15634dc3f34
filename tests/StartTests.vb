''' <summary>
''' Covers starting the form with and without a model, the About dialog, Exit and the error log.
''' WhenDialogOpens answers modal dialogs from a timer while ShowDialog blocks the test. ErrorTrace
''' writes its log into the temp folder under its name plus "LogFile.txt", and the tests read it
''' back there. Trace listeners are cleared before each ErrorTrace is made.
''' </summary>
Public Class StartTests
    <Fact>
    Public Sub StartWithModelShowsBFieldAndFluxLines()
        Using form = StartForm(DataFile("sample.i7"))
            ' 13 entries are the 12 elements plus the placeholder at index 0.
            Assert.Equal(13, MainFEMAnalyser.Model.MeshElements.Count)
            Assert.Equal(FlatStyle.Flat, form.btnBfield.FlatStyle)
            Assert.Equal(FlatStyle.Flat, form.btnFlux.FlatStyle)
            Assert.Equal(New Object() {PlotTypes.Bfield_ABS, PlotTypes.Flux_Lines}, MainFEMAnalyser.Model.AssignButton().ToArray)
            Assert.Equal("FEMAG Model Analyzer - " & DataFile("sample.i7"), form.Text)
            Assert.Equal("Mesh Size = 12 el", form.lblMeshElements.Text)
        End Using
    End Sub

    <Fact>
    Public Sub StartWithoutModelShowsAnEmptyWindow()
        ' An empty path opens no model, so the title and mesh label carry nothing about one.
        Using form = StartForm("")
            Assert.Null(MainFEMAnalyser.Model)
            Assert.Equal("FEMAG Model Analyzer", form.Text)
            Assert.Equal("", form.lblMeshElements.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsNameAndVersionAndClosesWithOk()
        Using form = StartForm("")
            Dim shown As String = ""
            ' The handler collects every control's text, then closes the box through its
            ' AcceptButton.
            WhenDialogOpens(Sub(dialog)
                                For Each c As Control In dialog.Controls
                                    shown &= c.Text & vbLf
                                Next
                                CType(dialog.AcceptButton, Button).PerformClick()
                            End Sub)
            form.AboutToolStripMenuItem.PerformClick()
            Assert.Contains("FEMAG Model Analyzer", shown)
            Assert.Contains("Version 1.0.0.0", shown)
            ' Only the main form is left open once OK has closed the About box.
            Assert.Equal(1, Application.OpenForms.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ExitClosesTheWindowAndTheErrorLog()
        Dim form = StartForm(DataFile("sample.i7"))
        Diagnostics.Trace.Listeners.Clear()
        Dim trace As New ErrorTrace("FEMModelAnalyzerExitTest")
        form.mnuFileExit.PerformClick()
        Assert.True(form.IsDisposed)
        trace.Dispose()
        Dim log = File.ReadAllText(Path.GetTempPath() & "FEMModelAnalyzerExitTestLogFile.txt")
        Assert.Contains("Application Version: 1.0.0.0", log)
        Assert.Contains("Application: FEMModelAnalyzerExitTest ended", log)
        ' A log that cannot be created leaves the log off rather than retrying for ever.
        Dim missingFolder = Path.Combine("missing" & Guid.NewGuid().ToString("N"), "x")
        ' A log that cannot be created must not hang: creating and disposing must finish within
        ' ten seconds.
        Assert.True(Threading.Tasks.Task.Run(Sub() Call New ErrorTrace(missingFolder).Dispose()).Wait(10000))
    End Sub

    <Fact>
    Public Sub UnhandledErrorIsLoggedAndShown()
        Using form = StartForm(DataFile("sample.i7"))
            Diagnostics.Trace.Listeners.Clear()
            Dim trace As New ErrorTrace("FEMModelAnalyzerErrorTest")
            Dim message As String = ""
            WhenDialogOpens(Sub(dialog)
                                message = dialog.Text
                                dialog.Close()
                            End Sub)
            ' The thread-exception handler is called directly; the shown dialog is titled
            ' "Application Error".
            trace.CatchError(Nothing, New Threading.ThreadExceptionEventArgs(New InvalidOperationException("broken plot")))
            Assert.Equal("Application Error", message)
            Dim log = File.ReadAllText(Path.GetTempPath() & "FEMModelAnalyzerErrorTestLogFile.txt")
            Assert.Contains("Error: broken plot", log)
            ' The log names the model file that was open when the error happened.
            Assert.Contains("i7 File To Send: " & DataFile("sample.i7"), log)
            Assert.Contains("Stack Trace:", log)
        End Using
    End Sub
End Class
