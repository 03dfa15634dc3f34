''' <summary>
''' Starts and stops the application. Main sets the accuracy value and sends UI-thread and unhandled
''' exceptions to one error tracer. It then opens the display form with the first command-line
''' argument, or an empty string, and runs it until the form closes. Module fields hold the shared
''' model, display form and saved plots. DisplayText writes to the form's status strip only when
''' asked to. ExitProgram releases the form, model and tracer before the process ends.
''' </summary>
Friend Module MainFEMAnalyser
    Public AccPickPointError2 As Double
    Public FEMVersion As String
    Public ReleaseDate As Date
    Public objErrorTrace As ErrorTrace

    Public Acc As Double
    Public LastOpenFolder As String
    Public BatchFile As String

    Public Model As CBGlobal
    Public formDisplay As FrmDisplay
    Public Savedplots(999) As CBSavedPlot
    Public isCentered As Boolean

    Public Sub Main(ByVal args() As String)
        Acc = 1000000.0
        FEMVersion = My.Application.Info.Version.ToString
        ReleaseDate = #12/15/2026#
        objErrorTrace = New ErrorTrace("FEMModelAnalyzer")
        ' ThreadException covers Windows Forms UI-thread errors, and UnhandledException covers the
        ' rest.
        AddHandler Application.ThreadException, AddressOf objErrorTrace.CatchError
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf objErrorTrace.CatchError
        formDisplay = New FrmDisplay(If(args.Length > 0, args(0), ""), False, False, enumFieldPlotType.Normal, "", "")
        ' Application.Run blocks until this form closes, so ExitProgram runs only after the UI has
        ' finished.
        Application.Run(formDisplay)
        ExitProgram()
    End Sub

    Public Sub GetMemorySize()
        Dim prog As Process
        Dim MWS As Long = 0
        prog = Process.GetCurrentProcess
        MWS = prog.PrivateMemorySize64

    End Sub

    Public Sub ExitProgram()
        DisplayText("Exiting FEMAG Model Analyzer - " & Date.Now.ToUniversalTime, False, MessageBoxIcon.None)
        Dispose()
        End
        Application.Exit()

    End Sub

    Private Sub Dispose()
        ' Errors while disposing the form are swallowed, so the tracer below is still disposed.
        Try
            formDisplay.Dispose()
            formDisplay = Nothing

            Model = Nothing
        Catch ex As Exception
        End Try
        If Not objErrorTrace Is Nothing Then
            objErrorTrace.Dispose()
        End If
        objErrorTrace = Nothing

    End Sub

    Public Sub DisplayText(ByVal text As String, ByVal ShowToStatusBar As Boolean, ByVal icon As MessageBoxIcon)


        ' The nested checks skip a form that is not yet created or already disposed, as during
        ' shutdown.
        If ShowToStatusBar Then
            If Not formDisplay Is Nothing Then
                If Not formDisplay.IsDisposed Then
                    ' Display the text in the Status Strip of the display form
                    formDisplay.tsStatusLabel.Text = text
                    ' Invalidate followed by Refresh repaints at once, so the text appears even
                    ' while a long task holds the message loop.
                    formDisplay.tsStatusLabel.Invalidate()
                    formDisplay.StatusStrip1.Refresh()
                End If
            End If
        End If

    End Sub
End Module
