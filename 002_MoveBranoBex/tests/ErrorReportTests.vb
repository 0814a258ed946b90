Imports System.IO
Imports System.Net
Imports Xunit

''' <summary>
''' The report goes to the error-reporting server's host name, which the hosts file points at
''' this machine (.ci/run adds the line), where the server stand-in listens on port 80.
''' </summary>
Public Class ErrorReportTests

    ''' <summary>
    ''' Starts the report server as a child process and returns it once it prints "listening". Every
    ''' later output line starting with "report" is collected into reports.
    ''' </summary>
    Private Shared Function StartServer(ByVal w As Wizard, ByVal reports As List(Of String)) As Process
        ' Fails early unless the report host's name resolves to a loopback address, since the
        ' wizard posts to that name.
        Assert.True(Dns.GetHostAddresses("www.lawsoft.example").Any(AddressOf IPAddress.IsLoopback), "www.lawsoft.example must point at 127.0.0.1 in the hosts file")
        Dim server = w.Start("ErrorReportServer.exe")
        Dim listening As New Threading.ManualResetEventSlim
        AddHandler server.OutputDataReceived, Sub(s, e)
                                                  ' Nothing marks the end of the output stream.
                                                  If e.Data Is Nothing Then Return
                                                  If e.Data.StartsWith("listening") Then listening.Set()
                                                  ' Output events arrive on another thread, so
                                                  ' additions are made under the list's lock.
                                                  SyncLock reports
                                                      If e.Data.StartsWith("report") Then reports.Add(e.Data)
                                                  End SyncLock
                                              End Sub
        server.BeginOutputReadLine()
        ' Allows the server 30 seconds to start.
        Assert.True(listening.Wait(30000), "the error-report server did not start")
        Return server
    End Function

    <Fact>
    Public Sub UnhandledException_ShowsTheDetails_ReportsAndExits()
        Using w As New Wizard
            w.InstallProduct()
            Dim reports As New List(Of String)
            Using server = StartServer(w, reports)
                Try
                    ' The steps raise the exception, view and close the details, open the policy
                    ' link and dismiss its message, then close the error dialog.
                    Dim seen = w.Steps("throw:Boom", "form:dlgError", "press:dlgError.lnkDetails", "form:dlgErrorDetails", "press:dlgErrorDetails.btnClose",
                                       "press:dlgError.lnkPolicy", "message:OK", "press:dlgError.btnClose")
                    Assert.Contains("form dlgErrorDetails: Application-level Exception occured in", seen)
                    Assert.Contains("System.InvalidOperationException: Boom", seen)
                    Assert.Contains("message What information is sent?: The Migration Wizard ONLY sends information", seen)
                    ' Closing the error dialog ends the wizard with exit code 0.
                    Assert.Contains("exit 0", seen)
                    ' The report can arrive after the wizard has exited, so the list is polled up
                    ' to 100 times at 100 ms, about 10 seconds.
                    For i As Integer = 1 To 100
                        If reports.Count > 0 Then Exit For
                        Threading.Thread.Sleep(100)
                    Next
                    ' Single requires exactly one report, and its line must name the program and
                    ' the exception type.
                    Assert.StartsWith("report POST /error-reporting/submit.php program=BranoBex Migration Wizard exception_type=System.InvalidOperationException exception=Application-level Exception", reports.Single)
                Finally
                    ' Killing the server in Finally keeps it from outliving a failed assertion.
                    server.Kill()
                End Try
            End Using
            ' Wizard.Start points MONO_EVENTLOG_TYPE at this folder under the temp HOME, and every
            ' log file in it is read.
            Dim logged = Directory.GetFiles(Path.Combine(w.Home, "eventlog"), "*.log", SearchOption.AllDirectories).Select(AddressOf File.ReadAllText)
            Assert.Contains(logged, Function(entry) entry.Contains("Unhandled Exception: Boom"))
        End Using
    End Sub

    <Fact>
    Public Sub UnhandledException_ContinuesWithoutReporting_WhenTheBoxIsCleared()
        Using w As New Wizard
            w.InstallProduct()
            Dim reports As New List(Of String)
            Using server = StartServer(w, reports)
                Try
                    ' Clearing the send-data check box before Continue should suppress the report.
                    ' The wizard keeps running until Cancel ends it.
                    Dim seen = w.Steps("throw:Boom", "form:dlgError", "press:dlgError.chkSendData", "press:dlgError.btnContinue", "state", "click:btnCancel")
                    ' Try to Continue keeps the wizard running.
                    Assert.Contains("state PageStart back=False next=False", seen)
                    Assert.Contains("exit 0", seen)
                    ' The absence of a report cannot be polled for, so the test waits a fixed
                    ' second before checking.
                    Threading.Thread.Sleep(1000)
                    Assert.Empty(reports)
                Finally
                    server.Kill()
                End Try
            End Using
        End Using
    End Sub
End Class
