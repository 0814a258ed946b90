' Stand-in for the Vista_Api library, which wraps Windows Vista's command link button and file
' dialogs: here a button that shows its description under its caption, and the standard WinForms
' file dialogs.
Imports System.ComponentModel

''' <summary>
''' A button showing its caption with the description drawn below it.
''' </summary>
Public Class CommandLink
    Inherits Button

    Private m_caption As String = String.Empty
    Private m_description As String = String.Empty

    Public Sub New()
        TextAlign = Drawing.ContentAlignment.TopLeft
        Padding = New Padding(8, 10, 8, 8)
    End Sub

    <Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
    Public Overrides Property Text As String
        Get
            Return m_caption
        End Get
        Set(ByVal value As String)
            m_caption = value
            MyBase.Text = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return m_description
        End Get
        Set(ByVal value As String)
            m_description = value
            Invalidate()
        End Set
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Dim top As Integer = Padding.Top + Font.Height + 6
        Dim area As New Drawing.Rectangle(Padding.Left, top, Width - Padding.Horizontal, Height - top - Padding.Bottom)
        TextRenderer.DrawText(e.Graphics, m_description, Font, area, Drawing.SystemColors.GrayText, TextFormatFlags.WordBreak Or TextFormatFlags.Left Or TextFormatFlags.Top)
    End Sub
End Class

''' <summary>
''' The file dialog settings the wizard sets, passed to a standard dialog when it is shown.
''' </summary>
Public MustInherit Class FileDialog
    Inherits Component

    Public Property DefaultExt As String = String.Empty
    Public Property FileName As String = String.Empty
    Public Property Filter As String = String.Empty
    Public Property Title As String = String.Empty
    Public Property InitialDirectory As String = String.Empty

    Protected MustOverride Function CreateDialog() As System.Windows.Forms.FileDialog

    Public Function ShowDialog() As DialogResult
        Using dialog As System.Windows.Forms.FileDialog = CreateDialog()
            dialog.DefaultExt = DefaultExt
            dialog.FileName = FileName
            dialog.Filter = Filter
            dialog.Title = Title
            dialog.InitialDirectory = InitialDirectory
            Dim result As DialogResult = dialog.ShowDialog()
            If result = DialogResult.OK Then FileName = dialog.FileName
            Return result
        End Using
    End Function
End Class

Public Class SaveFileDialog
    Inherits FileDialog

    Protected Overrides Function CreateDialog() As System.Windows.Forms.FileDialog
        Return New System.Windows.Forms.SaveFileDialog
    End Function
End Class

Public Class OpenFileDialog
    Inherits FileDialog

    Protected Overrides Function CreateDialog() As System.Windows.Forms.FileDialog
        Return New System.Windows.Forms.OpenFileDialog
    End Function
End Class
