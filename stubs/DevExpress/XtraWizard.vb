' Stand-in for the DevExpress library (DevExpress.XtraWizard): a wizard of pages with Back, Next,
' Cancel and Finish buttons, built on System.Windows.Forms.
Imports System.ComponentModel

Namespace DevExpress.XtraWizard

    Public Enum WizardStyle
        Wizard97
        WizardAero
    End Enum

    Public Enum Direction
        Forward
        Backward
    End Enum

    ''' <summary>
    ''' One page of the wizard. Its Text is the title shown above it; AllowBack and AllowNext
    ''' enable the wizard's Back and Next buttons while it is shown.
    ''' </summary>
    Public Class BaseWizardPage
        Inherits Panel

        Private m_allowBack As Boolean = True
        Private m_allowNext As Boolean = True
        Friend Owner As WizardControl

        Public Sub New()
            BackColor = Color.White
            Visible = False
        End Sub

        Public Property AllowBack As Boolean
            Get
                Return m_allowBack
            End Get
            Set(ByVal value As Boolean)
                m_allowBack = value
                If Owner IsNot Nothing Then Owner.UpdateButtons()
            End Set
        End Property

        Public Property AllowNext As Boolean
            Get
                Return m_allowNext
            End Get
            Set(ByVal value As Boolean)
                m_allowNext = value
                If Owner IsNot Nothing Then Owner.UpdateButtons()
            End Set
        End Property

        <Browsable(True), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
                If Owner IsNot Nothing Then Owner.UpdateButtons()
            End Set
        End Property
    End Class

    Public Class WizardPage
        Inherits BaseWizardPage
    End Class

    ''' <summary>
    ''' WelcomeWizardPage adds nothing to BaseWizardPage in this stub and is shown like any other
    ''' page, unlike DevExpress, where welcome and completion pages have their own layout apart from
    ''' interior pages.
    ''' </summary>
    Public Class WelcomeWizardPage
        Inherits BaseWizardPage
    End Class

    Public Class CompletionWizardPage
        Inherits BaseWizardPage
    End Class

    Public Class WizardPageCollection
        Inherits System.Collections.ObjectModel.Collection(Of BaseWizardPage)

        Private ReadOnly owner As WizardControl

        Friend Sub New(ByVal owner As WizardControl)
            Me.owner = owner
        End Sub

        Public Sub AddRange(ByVal pages As BaseWizardPage())
            For Each page In pages
                Add(page)
            Next
        End Sub

        Protected Overrides Sub InsertItem(ByVal index As Integer, ByVal item As BaseWizardPage)
            MyBase.InsertItem(index, item)
            item.Owner = owner
            If Not owner.Controls.Contains(item) Then owner.Controls.Add(item)
            owner.ShowSelectedPage()
        End Sub
    End Class

    Public Class WizardPageChangingEventArgs
        Inherits CancelEventArgs

        Public Sub New(ByVal prevPage As BaseWizardPage, ByVal page As BaseWizardPage, ByVal direction As Direction)
            Me.PrevPage = prevPage
            Me.Page = page
            Me.Direction = direction
        End Sub

        Public ReadOnly Property PrevPage As BaseWizardPage
        ''' <summary>
        ''' The page about to be shown; a handler may replace it.
        ''' </summary>
        Public Property Page As BaseWizardPage
        Public ReadOnly Property Direction As Direction
    End Class

    Public Class WizardPageChangedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal prevPage As BaseWizardPage, ByVal page As BaseWizardPage, ByVal direction As Direction)
            Me.PrevPage = prevPage
            Me.Page = page
            Me.Direction = direction
        End Sub

        Public ReadOnly Property PrevPage As BaseWizardPage
        Public ReadOnly Property Page As BaseWizardPage
        Public ReadOnly Property Direction As Direction
    End Class

    Public Delegate Sub WizardPageChangingEventHandler(ByVal sender As Object, ByVal e As WizardPageChangingEventArgs)
    Public Delegate Sub WizardPageChangedEventHandler(ByVal sender As Object, ByVal e As WizardPageChangedEventArgs)

    ''' <summary>
    ''' Shows one page at a time under its title, with Back, Next, Cancel and Finish below. Next
    ''' and Back, and setting SelectedPageIndex, raise SelectedPageChanging (which may cancel or
    ''' redirect the move) and then SelectedPageChanged. Finish shows on the last page.
    ''' </summary>
    Public Class WizardControl
        Inherits Control
        Implements ISupportInitialize

        Private ReadOnly titleLabel As New Label With {.Dock = DockStyle.Top, .Height = 40, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 11.0!, FontStyle.Bold), .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(12, 0, 0, 0), .BackColor = Color.White}
        Private ReadOnly buttonBar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 44, .FlowDirection = FlowDirection.RightToLeft, .WrapContents = False, .Padding = New Padding(6)}
        Private ReadOnly cancelButton As New Button With {.Name = "btnCancel", .Text = "Cancel", .Width = 80}
        Private ReadOnly finishButton As New Button With {.Name = "btnFinish", .Text = "&Finish", .Width = 80}
        Private ReadOnly nextButton As New Button With {.Name = "btnNext", .Text = "&Next >", .Width = 80}
        Private ReadOnly backButton As New Button With {.Name = "btnBack", .Text = "< &Back", .Width = 80}
        Private m_selectedPage As BaseWizardPage

        Public Event SelectedPageChanging As WizardPageChangingEventHandler
        Public Event SelectedPageChanged As WizardPageChangedEventHandler
        Public Event CancelClick As CancelEventHandler
        Public Event FinishClick As CancelEventHandler

        Public Sub New()
            Pages = New WizardPageCollection(Me)
            buttonBar.Controls.AddRange(New Control() {cancelButton, finishButton, nextButton, backButton})
            Controls.Add(titleLabel)
            Controls.Add(buttonBar)
            AddHandler backButton.Click, Sub() MoveTo(SelectedPageIndex - 1)
            AddHandler nextButton.Click, Sub() MoveTo(SelectedPageIndex + 1)
            AddHandler cancelButton.Click, Sub() RaiseEvent CancelClick(Me, New CancelEventArgs)
            AddHandler finishButton.Click, Sub() RaiseEvent FinishClick(Me, New CancelEventArgs)
        End Sub

        Public ReadOnly Property Pages As WizardPageCollection
        ''' <summary>
        ''' WizardStyle is only stored here and changes nothing in how the wizard is drawn or laid
        ''' out, unlike DevExpress, where Wizard97 and WizardAero give the wizard different
        ''' appearances.
        ''' </summary>
        Public Property WizardStyle As WizardStyle

        Public Property SelectedPageIndex As Integer
            Get
                Return Pages.IndexOf(m_selectedPage)
            End Get
            Set(ByVal value As Integer)
                MoveTo(value)
            End Set
        End Property

        Private Sub MoveTo(ByVal index As Integer)
            If index < 0 OrElse index >= Pages.Count Then Return
            Dim previous As BaseWizardPage = m_selectedPage
            If previous Is Pages(index) Then Return
            Dim direction As Direction = If(index < SelectedPageIndex, Direction.Backward, Direction.Forward)
            Dim changing As New WizardPageChangingEventArgs(previous, Pages(index), direction)
            If previous IsNot Nothing Then RaiseEvent SelectedPageChanging(Me, changing)
            If changing.Cancel OrElse changing.Page Is Nothing OrElse changing.Page Is previous Then Return
            m_selectedPage = changing.Page
            ShowSelectedPage()
            RaiseEvent SelectedPageChanged(Me, New WizardPageChangedEventArgs(previous, m_selectedPage, direction))
        End Sub

        Friend Sub ShowSelectedPage()
            If m_selectedPage Is Nothing AndAlso Pages.Count > 0 Then m_selectedPage = Pages(0)
            For Each page In Pages
                page.Visible = page Is m_selectedPage
            Next
            PerformLayout()
            UpdateButtons()
        End Sub

        Friend Sub UpdateButtons()
            If m_selectedPage Is Nothing Then Return
            Dim index As Integer = SelectedPageIndex
            Dim isLast As Boolean = index = Pages.Count - 1
            titleLabel.Text = m_selectedPage.Text
            backButton.Enabled = m_selectedPage.AllowBack AndAlso index > 0
            nextButton.Enabled = m_selectedPage.AllowNext AndAlso Not isLast
            nextButton.Visible = Not isLast
            finishButton.Visible = isLast
        End Sub

        Protected Overrides Sub OnLayout(ByVal levent As LayoutEventArgs)
            MyBase.OnLayout(levent)
            Dim top As Integer = titleLabel.Bottom
            Dim content As New Rectangle(0, top, ClientSize.Width, Math.Max(0, buttonBar.Top - top))
            For Each page In Pages
                page.Bounds = content
            Next
        End Sub

        ' The designer sizes the control while its layout is suspended, so lay it out once shown.
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            PerformLayout()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ShowSelectedPage()
        End Sub
    End Class
End Namespace
