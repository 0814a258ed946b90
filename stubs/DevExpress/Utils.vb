' Stand-in for the DevExpress library (DevExpress.Utils, DevExpress.LookAndFeel, DevExpress.Skins,
' DevExpress.UserSkins): appearance, tooltip and look-and-feel types that the wizard's designer
' builds. Appearance fonts and text alignment are applied to the control; skins and tooltips
' only hold their settings.
Namespace DevExpress.Utils

    Public Enum VertAlignment
        [Default]
        Top
        Center
        Bottom
    End Enum

    Public Enum WordWrap
        [Default]
        Wrap
        NoWrap
    End Enum

    Public Class AppearanceOptions
        Public Property UseFont As Boolean
    End Class

    Public Class TextOptions
        Private ReadOnly owner As AppearanceObject
        Private m_vAlignment As VertAlignment
        Private m_wordWrap As WordWrap

        Friend Sub New(ByVal owner As AppearanceObject)
            Me.owner = owner
        End Sub

        Public Property VAlignment As VertAlignment
            Get
                Return m_vAlignment
            End Get
            Set(ByVal value As VertAlignment)
                m_vAlignment = value
                owner.OnChanged()
            End Set
        End Property

        Public Property WordWrap As WordWrap
            Get
                Return m_wordWrap
            End Get
            Set(ByVal value As WordWrap)
                m_wordWrap = value
                owner.OnChanged()
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Font and text options of a control; setting them raises Changed, which the owning control
    ''' applies to itself.
    ''' </summary>
    Public Class AppearanceObject
        Private m_font As Font

        Public Sub New()
            Options = New AppearanceOptions
            TextOptions = New TextOptions(Me)
        End Sub

        Public Event Changed As EventHandler

        Public ReadOnly Property Options As AppearanceOptions
        Public ReadOnly Property TextOptions As TextOptions

        Public Property Font As Font
            Get
                Return m_font
            End Get
            Set(ByVal value As Font)
                m_font = value
                Options.UseFont = value IsNot Nothing
                OnChanged()
            End Set
        End Property

        Friend Sub OnChanged()
            RaiseEvent Changed(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class SerializableAppearanceObject
        Inherits AppearanceObject
    End Class

    Public Class ToolTipItem
        Public Property Text As String
        Public Property LeftIndent As Integer
    End Class

    Public Class ToolTipTitleItem
        Inherits ToolTipItem
    End Class

    ''' <summary>
    ''' A tooltip of a title and lines; ToString gives the text a plain ToolTip shows.
    ''' </summary>
    Public Class SuperToolTip
        Public ReadOnly Property Items As New List(Of ToolTipItem)

        Public Overrides Function ToString() As String
            Return String.Join(Environment.NewLine, Items.Select(Function(i) i.Text))
        End Function
    End Class

    Public Class KeyShortcut
        Public Sub New(ByVal key As Keys)
        End Sub
    End Class
End Namespace

Namespace DevExpress.LookAndFeel

    Public Class UserLookAndFeel
        Public Property SkinName As String = String.Empty
    End Class

    ''' <summary>
    ''' The application's default look and feel; the stand-in keeps the skin name only.
    ''' </summary>
    Public Class DefaultLookAndFeel
        Inherits System.ComponentModel.Component

        Public Sub New()
        End Sub

        Public Sub New(ByVal container As System.ComponentModel.IContainer)
            container.Add(Me)
        End Sub

        Public ReadOnly Property LookAndFeel As New UserLookAndFeel
    End Class
End Namespace

Namespace DevExpress.Skins

    Public NotInheritable Class SkinManager
        Private Sub New()
        End Sub

        Public Shared Sub EnableFormSkins()
        End Sub
    End Class
End Namespace

Namespace DevExpress.UserSkins

    Public NotInheritable Class BonusSkins
        Private Sub New()
        End Sub

        Public Shared Sub Register()
        End Sub
    End Class
End Namespace
