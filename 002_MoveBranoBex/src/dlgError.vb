''' <summary>
''' Presents an unhandled-error report and packs two user choices into one DialogResult. Close gives
''' Abort with the send box ticked and Cancel without it; Continue gives Retry or OK the same way.
''' The unhandled-exception handler uploads on Abort or Retry and quits on Abort or Cancel, so
''' changing this mapping changes both behaviours. The message is set through the write-only
''' errorMessage property before showing and kept privately. It is copied into a separate details
''' dialog only when the details link is clicked, and any failure there is shown in a message box.
''' The policy link only displays fixed text.
''' </summary>
Class dlgError
    Private m_errorMessage As String
    Public WriteOnly Property errorMessage() As String
        Set(ByVal strErrorMessage As String)
            Try
                m_errorMessage = strErrorMessage
            Catch ex As Exception
            End Try
        End Set
    End Property

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        If chkSendData.Checked = True Then
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        Else
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub btnContinue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnContinue.Click
        If chkSendData.Checked = True Then
            Me.DialogResult = Windows.Forms.DialogResult.Retry
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub lnkDetails_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkDetails.LinkClicked
        Try
            Dim dlg As New dlgErrorDetails
            dlg.txtError.Text = m_errorMessage
            dlg.ShowDialog()
            dlg.Dispose()
            dlg = Nothing
        Catch ex As Exception
            MessageBox.Show("The details could not be displayed because of this error:" & ControlChars.NewLine & ex.Message, "Error Displaying Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub lnkPolicy_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkPolicy.LinkClicked
        MessageBox.Show("The Migration Wizard ONLY sends information on the error to Contoso Software Corporation." & ControlChars.NewLine & "To see the exact information that will be sent, click 'Show me the details of this error'." & ControlChars.NewLine & ControlChars.NewLine & "NO personal information is sent along with the error message.", "What information is sent?", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub
End Class
