' Stand-in for the DevExpress library (DevExpress.XtraEditors): the form, label, button editor,
' progress bars and message box that the wizard uses, built on System.Windows.Forms.
Imports System.ComponentModel
Imports DevExpress.Utils

Namespace DevExpress.XtraEditors

    Public Enum LabelAutoSizeMode
        [Default]
        None
        Horizontal
        Vertical
    End Enum

    Public Enum ImageLocation
        [Default]
        MiddleCenter
    End Enum

    ''' <summary>
    ''' A form whose Appearance font, when set, becomes the form's font.
    ''' </summary>
    Public Class XtraForm
        Inherits Form

        Public Sub New()
            ' DevExpress applies more of Appearance to XtraForm, while this stub copies only a
            ' non-null Font.
            AddHandler Appearance.Changed, Sub() If Appearance.Font IsNot Nothing Then Me.Font = Appearance.Font
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject
    End Class

    ''' <summary>
    ''' A label that takes its font and vertical alignment from Appearance. With AutoSizeMode
    ''' Vertical it keeps its width and grows to fit the wrapped text; in the default and
    ''' Horizontal modes it fits its size to the text on one line; with None it keeps its size.
    ''' </summary>
    Public Class LabelControl
        Inherits Label

        Private m_autoSizeMode As LabelAutoSizeMode

        Public Sub New()
            AddHandler Appearance.Changed, AddressOf ApplyAppearance
        End Sub

        Public ReadOnly Property Appearance As New AppearanceObject

        Public Shadows Property AutoSizeMode As LabelAutoSizeMode
            Get
                Return m_autoSizeMode
            End Get
            Set(ByVal value As LabelAutoSizeMode)
                m_autoSizeMode = value
                FitToText()
            End Set
        End Property

        Private Sub ApplyAppearance(ByVal sender As Object, ByVal e As EventArgs)
            If Appearance.Font IsNot Nothing Then Me.Font = Appearance.Font
            ' Only VAlignment is applied, always with left horizontal alignment. WordWrap is
            ' stored but never read here, unlike DevExpress, which honours both.
            Select Case Appearance.TextOptions.VAlignment
                Case VertAlignment.Bottom
                    TextAlign = ContentAlignment.BottomLeft
                Case VertAlignment.Center
                    TextAlign = ContentAlignment.MiddleLeft
                Case Else
                    TextAlign = ContentAlignment.TopLeft
            End Select
            FitToText()
        End Sub

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            FitToText()
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            FitToText()
        End Sub

        Private Sub FitToText()
            Select Case m_autoSizeMode
                Case LabelAutoSizeMode.Vertical
                    If Width <= 0 Then Return
                    Dim needed As Integer = TextRenderer.MeasureText(Text, Font, New Size(Width, Integer.MaxValue), TextFormatFlags.WordBreak).Height
                    If needed > 0 AndAlso needed <> Height Then Height = needed
                Case LabelAutoSizeMode.Default, LabelAutoSizeMode.Horizontal
                    Dim needed As Size = TextRenderer.MeasureText(Text, Font)
                    ' A label anchored on the right only keeps its right edge, so a wider text
                    ' grows to the left and stays on the page.
                    If (Anchor And (AnchorStyles.Left Or AnchorStyles.Right)) = AnchorStyles.Right Then Left -= needed.Width - Width
                    If needed <> Size Then Size = needed
            End Select
        End Sub
    End Class

    Public Class RepositoryItem
        Implements ISupportInitialize

        Public ReadOnly Property Appearance As New AppearanceObject

        ''' <summary>
        ''' Both methods are empty, so changes are applied as soon as they are set rather than
        ''' batched until EndInit as in DevExpress.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

    Public Class RepositoryItemButtonEdit
        Inherits RepositoryItem

        Friend Event Changed As EventHandler
        Private m_readOnly As Boolean

        Public Sub New()
            Buttons = New Controls.EditorButtonCollection(Me)
            AddHandler Appearance.Changed, Sub() RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub

        Public ReadOnly Property Buttons As Controls.EditorButtonCollection

        Public Property [ReadOnly] As Boolean
            Get
                Return m_readOnly
            End Get
            Set(ByVal value As Boolean)
                m_readOnly = value
                RaiseEvent Changed(Me, EventArgs.Empty)
            End Set
        End Property

        Friend Sub OnButtonsChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>
    ''' A text box with editor buttons beside it; a click on a button raises ButtonClick.
    ''' </summary>
    Public Class ButtonEdit
        Inherits UserControl

        Private ReadOnly editor As New TextBox With {.Dock = DockStyle.Fill}
        Private ReadOnly buttonPanel As New FlowLayoutPanel With {.Dock = DockStyle.Right, .AutoSize = True, .WrapContents = False, .Margin = Padding.Empty}
        Private ReadOnly tips As New ToolTip

        Public Event ButtonClick As Controls.ButtonPressedEventHandler

        Public Sub New()
            Properties = New RepositoryItemButtonEdit
            AddHandler Properties.Changed, AddressOf ApplyProperties
            Controls.Add(editor)
            Controls.Add(buttonPanel)
            Height = editor.PreferredHeight
        End Sub

        Public ReadOnly Property Properties As RepositoryItemButtonEdit

        <Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Overrides Property Text As String
            Get
                Return editor.Text
            End Get
            Set(ByVal value As String)
                editor.Text = value
            End Set
        End Property

        Private Sub PerformClick(ByVal buttonIndex As Integer)
            RaiseEvent ButtonClick(Me, New Controls.ButtonPressedEventArgs(Properties.Buttons(buttonIndex)))
        End Sub

        Private Sub ApplyProperties(ByVal sender As Object, ByVal e As EventArgs)
            editor.ReadOnly = Properties.ReadOnly
            If Properties.Appearance.Font IsNot Nothing Then editor.Font = Properties.Appearance.Font
            buttonPanel.Controls.Clear()
            For i As Integer = 0 To Properties.Buttons.Count - 1
                Dim index As Integer = i
                Dim editorButton = Properties.Buttons(i)
                Dim b As New Button With {.Text = editorButton.Caption, .AutoSize = True, .Visible = editorButton.Visible, .Enabled = editorButton.Enabled, .Margin = Padding.Empty}
                AddHandler b.Click, Sub() PerformClick(index)
                If editorButton.SuperTip IsNot Nothing Then tips.SetToolTip(b, editorButton.SuperTip.ToString)
                buttonPanel.Controls.Add(b)
            Next
        End Sub
    End Class

    Public Class RepositoryItemProgressBar
        Inherits RepositoryItem

        Public Property ShowTitle As Boolean
        ''' <summary>
        ''' ProgressViewStyle is stored but never read, so Broken draws the same as Solid, unlike
        ''' DevExpress.
        ''' </summary>
        Public Property ProgressViewStyle As Controls.ProgressViewStyle
    End Class

    Public Class RepositoryItemMarqueeProgressBar
        Inherits RepositoryItem
    End Class

    ''' <summary>
    ''' A progress bar from 0 to 100; Position and EditValue both set the value, and with ShowTitle
    ''' the percentage is drawn on it.
    ''' </summary>
    Public Class ProgressBarControl
        Inherits UserControl

        ''' <summary>
        ''' The range is fixed at 0 to 100 here, whereas in DevExpress Properties.Minimum and
        ''' Maximum set it.
        ''' </summary>
        Private ReadOnly bar As New ProgressBar With {.Dock = DockStyle.Fill, .Minimum = 0, .Maximum = 100}
        Private ReadOnly title As New Label With {.Dock = DockStyle.Right, .AutoSize = True, .TextAlign = ContentAlignment.MiddleRight}

        Public Sub New()
            Controls.Add(bar)
            Controls.Add(title)
            UpdateTitle()
        End Sub

        Public ReadOnly Property Properties As New RepositoryItemProgressBar

        Public Property Position As Integer
            Get
                Return bar.Value
            End Get
            Set(ByVal value As Integer)
                bar.Value = Math.Max(bar.Minimum, Math.Min(bar.Maximum, value))
                UpdateTitle()
            End Set
        End Property

        Public Property EditValue As Object
            Get
                Return Position
            End Get
            Set(ByVal value As Object)
                Position = CInt(value)
            End Set
        End Property

        Private Sub UpdateTitle()
            ' ShowTitle is read only here, so changing it takes effect at the next Position set,
            ' not at once as in DevExpress.
            title.Visible = Properties.ShowTitle
            title.Text = bar.Value & "%"
        End Sub
    End Class

    ''' <summary>
    ''' A progress bar that runs continuously to show work of unknown length.
    ''' </summary>
    Public Class MarqueeProgressBarControl
        Inherits UserControl

        Private ReadOnly bar As New ProgressBar With {.Dock = DockStyle.Fill, .Style = ProgressBarStyle.Marquee}

        Public Sub New()
            Controls.Add(bar)
        End Sub

        Public ReadOnly Property Properties As New RepositoryItemMarqueeProgressBar
        ''' <summary>
        ''' EditValue is only stored and is not connected to the bar.
        ''' </summary>
        Public Property EditValue As Object
    End Class

    ''' <summary>
    ''' The suite's message box; it shows the standard one.
    ''' </summary>
    Public NotInheritable Class XtraMessageBox
        Private Sub New()
        End Sub

        Public Shared Function Show(ByVal text As String, ByVal caption As String, ByVal buttons As MessageBoxButtons, ByVal icon As MessageBoxIcon) As DialogResult
            Return MessageBox.Show(text, caption, buttons, icon)
        End Function
    End Class
End Namespace

Namespace DevExpress.XtraEditors.Controls

    Public Enum ButtonPredefines
        Glyph
        Ellipsis
    End Enum

    Public Enum ProgressViewStyle
        Solid
        Broken
    End Enum

    ''' <summary>
    ''' One button of a ButtonEdit, as the designer's constructor describes it.
    ''' </summary>
    Public Class EditorButton
        ''' <summary>
        ''' Only caption, enabled, visible and superTip are kept. kind, width, image, shortcut,
        ''' appearance, toolTip and tag are ignored, so for example an Ellipsis button shows no
        ''' ellipsis glyph, unlike DevExpress.
        ''' </summary>
        Public Sub New(ByVal kind As ButtonPredefines, ByVal caption As String, ByVal width As Integer, ByVal enabled As Boolean, ByVal visible As Boolean, ByVal isLeft As Boolean, ByVal imageLocation As ImageLocation, ByVal image As Image, ByVal shortcut As DevExpress.Utils.KeyShortcut, ByVal appearance As DevExpress.Utils.AppearanceObject, ByVal toolTip As String, ByVal tag As Object, ByVal superTip As DevExpress.Utils.SuperToolTip, ByVal enableImageTransparency As Boolean)
            Me.Caption = caption
            Me.Enabled = enabled
            Me.Visible = visible
            Me.SuperTip = superTip
        End Sub

        Public ReadOnly Property Caption As String
        Public ReadOnly Property Enabled As Boolean
        Public ReadOnly Property Visible As Boolean
        Public ReadOnly Property SuperTip As DevExpress.Utils.SuperToolTip
    End Class

    Public Class EditorButtonCollection
        Inherits System.Collections.ObjectModel.Collection(Of EditorButton)

        Private ReadOnly owner As RepositoryItemButtonEdit

        Friend Sub New(ByVal owner As RepositoryItemButtonEdit)
            Me.owner = owner
        End Sub

        Public Sub AddRange(ByVal buttons As EditorButton())
            For Each b In buttons
                Add(b)
            Next
            owner.OnButtonsChanged()
        End Sub
    End Class

    Public Class ButtonPressedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal button As EditorButton)
            Me.Button = button
        End Sub

        Public ReadOnly Property Button As EditorButton
    End Class

    Public Delegate Sub ButtonPressedEventHandler(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)
End Namespace
