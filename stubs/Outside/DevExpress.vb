' Stand-in for DevExpress WinForms (XtraEditors.XtraForm, XtraWaitForm.ProgressPanel): the members
' the library's designers set, on top of WinForms' own Form and a label with a marquee bar.
Namespace DevExpress.Utils
    Public Class AppearanceOptions
        Public Property UseFont As Boolean
        Public Property UseBackColor As Boolean
    End Class

    Public Class AppearanceObject
        Public Property BackColor As Color = Color.Transparent
        Public Property Font As Font = Control.DefaultFont
        Public ReadOnly Property Options As New AppearanceOptions
    End Class
End Namespace

Namespace DevExpress.LookAndFeel
    Public Class UserLookAndFeel
        Public Property SkinName As String = ""
        Public Property UseDefaultLookAndFeel As Boolean = True
    End Class
End Namespace

Namespace DevExpress.XtraEditors
    Public Class XtraForm
        Inherits Form
        Public ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject
    End Class
End Namespace

Namespace DevExpress.XtraWaitForm
    ''' <summary>A caption over a running marquee bar.</summary>
    Public Class ProgressPanel
        Inherits UserControl
        Private ReadOnly c_caption As New Label With {.Dock = DockStyle.Top, .Height = 18}
        Private ReadOnly c_bar As New ProgressBar With {.Dock = DockStyle.Top, .Height = 10, .Style = ProgressBarStyle.Marquee}

        Public Sub New()
            Controls.Add(c_bar)
            Controls.Add(c_caption)
        End Sub

        ''' <summary>
        ''' These appearance, look-and-feel and layout properties, like XtraForm's Appearance, are
        ''' only stored here and never drawn, unlike DevExpress, which applies them.
        ''' </summary>
        Public ReadOnly Property Appearance As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property AppearanceCaption As New DevExpress.Utils.AppearanceObject
        Public ReadOnly Property LookAndFeel As New DevExpress.LookAndFeel.UserLookAndFeel
        Public Property AutoHeight As Boolean
        Public Property AutoWidth As Boolean
        Public Property ShowDescription As Boolean
        Public Property BarAnimationElementThickness As Integer
        Public Property Caption As String
            Get
                Return c_caption.Text
            End Get
            Set(value As String)
                c_caption.Text = value
            End Set
        End Property
    End Class
End Namespace
