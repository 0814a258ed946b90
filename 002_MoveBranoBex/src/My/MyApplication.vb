' Handles any exception that escapes the application. It writes the message to the Windows event
' log, then shows dlgError with a header giving the product description and version, followed by
' the full exception text. It then acts on the dialog's result, which carries two choices at once:
' whether to send the report and whether to keep running. Two separate checks decode these
' choices.
Namespace My
    Partial Class MyApplication

        Private Sub MyApplication_UnhandledException(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            EventLog.WriteEntry(My.Application.Info.ProductName, "Unhandled Exception: " & e.Exception.Message)
            Dim dlgErr As New MoveBranoBex.dlgError
            Dim strErrorHeader As String = "Application-level Exception occured in " & My.Application.Info.Description & " version " & My.Application.Info.Version.ToString & Environment.NewLine
            Dim strErrorMessage As String = strErrorHeader & e.Exception.ToString
            dlgErr.errorMessage = strErrorMessage

            Dim returnValue As DialogResult = dlgErr.ShowDialog
            dlgErr.Dispose()

            ' Retry and Abort both mean the send box was ticked. The report is posted as form
            ' fields, and any upload failure is swallowed so that reporting cannot raise a second
            ' exception inside this handler.
            If returnValue = Windows.Forms.DialogResult.Retry Or returnValue = Windows.Forms.DialogResult.Abort Then
                Dim webClient As New System.Net.WebClient
                Try

                    Dim data As New System.Collections.Specialized.NameValueCollection
                    data.Add("program", My.Application.Info.ProductName)
                    data.Add("exception", strErrorMessage)
                    data.Add("exception_type", e.Exception.GetType.FullName)

                    Try
                        webClient.UploadValues("http://www.lawsoft.example/error-reporting/submit.php", "POST", data)
                        'We don't really care if it succeeds so no checking is done
                    Catch ex As Exception
                        'ignore
                    End Try
                Finally
                    If Not webClient Is Nothing Then webClient.Dispose()
                End Try
            End If
            ' Abort or Cancel means Close was pressed, so the program quits; Retry or OK keeps it
            ' running.
            If returnValue = Windows.Forms.DialogResult.Abort Or returnValue = Windows.Forms.DialogResult.Cancel Then
                System.Windows.Forms.Application.Exit()
            Else
                ' The application base ends the program after this handler unless told not to.
                e.ExitApplication = False
            End If
        End Sub
    End Class
End Namespace
