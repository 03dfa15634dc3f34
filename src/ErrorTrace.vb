Imports System.IO
Imports System.Threading
Imports System.Diagnostics

''' <summary>
''' Logs unhandled exceptions to a file in the temp folder through Trace, shows a dialog and then
''' ends the application.
''' </summary>
Friend Class ErrorTrace
    Private m_errorFile As StreamWriter
    Private m_fileListener As TextWriterTraceListener
    Private m_sAppName As String = ""
    Private m_tsTraceSwitch As TraceSwitch
    Private mErrorFileName As String = ""

    Public Sub New(ByVal sApplication As String)
        Dim tsLevel As TraceLevel = TraceLevel.Verbose
        m_tsTraceSwitch = New TraceSwitch("ErrorSwitch", "ErrorSwitch")
        m_tsTraceSwitch.Level = tsLevel

        If m_tsTraceSwitch.Level = TraceLevel.Off Then Exit Sub

        Try
            Dim iInc As Integer
            Dim sNum As String
            Dim bFlag As Boolean

            iInc = 0

            sNum = ""

            ' Pick a file name and try creating it in the temp directory
            mErrorFileName = System.IO.Path.GetTempPath & sApplication & "LogFile" & sNum & ".txt"

            bFlag = False

            ' The first attempt uses no number. Each failed create retries with suffix 1, 2, ...,
            ' and the loop ends when a file could be created or after ten failures.
            Do
                Try
                    m_errorFile = File.CreateText(mErrorFileName)
                    'Since this worked Mark Flag as TRUE
                    bFlag = True

                Catch e As Exception
                    iInc = iInc + 1
                    If iInc > 0 Then
                        sNum = iInc.ToString
                    End If
                    mErrorFileName = System.IO.Path.GetTempPath & "\" & sApplication & "LogFile" & sNum & ".txt"
                End Try

            Loop Until bFlag = True Or iInc = 10

        Catch exE As Exception
        End Try
        ' Without a log file there is nothing to listen to, and the log stays off.
        If m_errorFile Is Nothing Then Exit Sub

        ' Trace.Listeners is shared by the whole process, so every Trace call from any class also
        ' goes to this file.
        m_fileListener = New TextWriterTraceListener(m_errorFile)
        Trace.Listeners.Add(m_fileListener)

        'Write to the Error Log File to give info to the User
        m_sAppName = sApplication

        ' These header lines are written once per run, before any error entry.
        Trace.WriteLine(DateTime.Now & " Application: " & m_sAppName & " started")
        Trace.WriteLine("Application Version: " & MainFEMAnalyser.FEMVersion.ToString)
        Trace.WriteLine("Release Date: " & MainFEMAnalyser.ReleaseDate.ToLongDateString)
        Trace.WriteLine("Current Directory: " & Environment.CommandLine)
        Trace.WriteLine("Machine Name: " & Environment.MachineName)
        Trace.WriteLine("Operating System: " & Environment.OSVersion.ToString)
        Trace.WriteLine("Processor Count: " & Environment.ProcessorCount.ToString)
        Trace.WriteLine("User: " & Environment.UserName.ToString)
        Trace.WriteLine("------------------------------------------")
        
    End Sub

    Private Sub writeError(ByVal eException As Exception)
        'Added the WriteLineIf TraceSwitch to control
        'when the Exception information displayed on screen
        'and in the LogFile.txt file

        Trace.WriteLineIf(m_tsTraceSwitch.TraceInfo, "Error: " & eException.Message)
        ' Model may not be loaded yet, and reading Filename on Nothing would throw inside the
        ' error handler.
        If Not MainFEMAnalyser.Model Is Nothing Then
            Trace.WriteLineIf(m_tsTraceSwitch.TraceInfo, "i7 File To Send: " & MainFEMAnalyser.Model.Filename)
        End If
        Trace.WriteLineIf(m_tsTraceSwitch.TraceVerbose, "Stack Trace: ")
        Trace.WriteLineIf(m_tsTraceSwitch.TraceVerbose, eException.StackTrace)
        Trace.WriteLineIf(m_tsTraceSwitch.TraceVerbose, "------------------------------------")

        ' Both paths close Trace and exit. If the detailed dialog itself throws, the plain Fatal
        ' Error box is shown, and Finally still closes and exits.
        Try
            ShowThreadExceptionDialog(eException)

            ' Trace.Close flushes and closes the listeners, so the log is complete before the
            ' application exits.
            Trace.Close()
            Application.Exit()

        Catch
            Try
                MessageBox.Show("Fatal Error", "Fatal Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Finally
                Trace.Close()
                Application.Exit()
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' UnhandledExceptionEventArgs.ExceptionObject is typed Object and need not be an Exception.
    ''' </summary>
    Private Sub writeError(ByVal exObject As Object)
        Dim eException As Exception = Nothing
        'Added the WriteLineIf TraceSwitch to control
        'when the Exception information displayed on screen
        'and in the LogFile.txt file

        If TypeOf exObject Is Exception Then
            eException = CType(exObject, Exception)
        End If

        If Not eException Is Nothing Then
            Trace.WriteLineIf(m_tsTraceSwitch.TraceInfo, "Error: " & eException.Message)
            If Not MainFEMAnalyser.Model Is Nothing Then
                Trace.WriteLineIf(m_tsTraceSwitch.TraceInfo, "i7 File To Send: " & MainFEMAnalyser.Model.Filename)
            End If
            Trace.WriteLineIf(m_tsTraceSwitch.TraceVerbose, "Stack Trace: ")
            Trace.WriteLineIf(m_tsTraceSwitch.TraceVerbose, eException.StackTrace)
            Trace.WriteLineIf(m_tsTraceSwitch.TraceVerbose, "------------------------------------")
        Else
            ' A non-exception object is logged only through its ToString, at verbose level.
            Trace.WriteLineIf(m_tsTraceSwitch.TraceVerbose, exObject.ToString)
        End If

        Try
            ' When exObject was not an Exception, eException is Nothing. The dialog then throws on
            ' ex.Message, and the Catch shows the plain Fatal Error box.
            ShowThreadExceptionDialog(eException)

            Trace.Close()
            Application.Exit()

        Catch
            Try
                MessageBox.Show("Fatal Error", "Fatal Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
            Finally
                Trace.Close()
                Application.Exit()
            End Try
        End Try

    End Sub

    ''' <summary>
    ''' Handler for Application.ThreadException. e.Exception is typed Exception, so the Exception
    ''' overload of writeError is chosen.
    ''' </summary>
    Public Sub CatchError(ByVal sender As Object, ByVal e As System.Threading.ThreadExceptionEventArgs)
        'Main Error Handling Rutine for TRY CATCH Statements
        'and for the User Error trapping
        If m_tsTraceSwitch.Level <> TraceLevel.Off Then
            ' This calls is required for subclassing or catching Thread
            ' Exceptions, as some exceptions are added to the calling stack
            ' and are sent to the ThreadException event handler.
            writeError((e.Exception))
        End If
    End Sub

    'Unhandled Exceptions are exceptions that are not caught by the class.
    Public Sub CatchError(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        ' e.ExceptionObject is typed Object, so the Object overload of writeError is chosen.
        If m_tsTraceSwitch.Level <> TraceLevel.Off Then
            writeError((e.ExceptionObject))
        End If
    End Sub

    Private Sub writeText(ByVal sMessageToWrite As String)

        Trace.WriteLineIf(m_tsTraceSwitch.TraceInfo, sMessageToWrite)

    End Sub

    Public Sub Dispose()

        Dim exE As Exception

        If m_tsTraceSwitch.Level = TraceLevel.Off Then Exit Sub

        Trace.WriteLine(DateTime.Now & "  Application: " & m_sAppName & " ended")
        Try
            ' Flush first so buffered lines reach the file. Any error is ignored so that
            ' Trace.Close still runs.
            m_errorFile.Flush()
            m_errorFile.Close()

        Catch exE

        End Try
        'make sure to close the log file
        Trace.Close()
        m_errorFile = Nothing
    End Sub


    ''' <summary>
    ''' The message names the log file. It names the model file only when a model with a non-empty
    ''' file name is loaded.
    ''' </summary>
    Private Function ShowThreadExceptionDialog(ByVal ex As Exception) As System.Windows.Forms.DialogResult
        Dim errorMsg As String
        Dim errorMsg1 As String
        Dim errorMsg2 As String
        Dim errorMsg3 As String

        errorMsg1 = "Unhandled Exception:" & vbCrLf & vbCrLf & _
                    ex.Message & vbCrLf & vbCrLf & _
                    ex.GetType.ToString & vbCrLf & vbCrLf & vbCrLf & vbCrLf

        errorMsg2 = "PLEASE SEND ERROR MESSAGE FILE: " & mErrorFileName & vbCrLf

        ' AndAlso keeps Filename from being read when Model is Nothing.
        If Not MainFEMAnalyser.Model Is Nothing AndAlso MainFEMAnalyser.Model.Filename <> "" Then
            errorMsg2 = errorMsg2 & "AND i7 FILE :" & MainFEMAnalyser.Model.Filename & " TO SUPPORT" & vbCrLf & vbCrLf & vbCrLf
        Else
            errorMsg2 = errorMsg2 & vbCrLf & vbCrLf
        End If

        errorMsg3 = "Stack Trace:" & vbCrLf & ex.StackTrace

        errorMsg = errorMsg1 & errorMsg2 & errorMsg3

        Return MessageBox.Show(errorMsg, "Application Error", MessageBoxButtons.OK, MessageBoxIcon.Stop)

    End Function

End Class
