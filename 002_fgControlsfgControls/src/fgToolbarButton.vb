''' <summary>
''' Wraps one ToolBarButton and forwards its enabled, image, tooltip, pushed, visible, style and
''' drop-down menu settings to it. The st fields hold the four style values that can be passed to
''' Style. Value hands the wrapped button to fgToolbar.AddToolBarButton or swaps it for another
''' button.
''' </summary>
Public Class fgToolBarButton
    Public stDropDownButton As System.Windows.Forms.ToolBarButtonStyle = Windows.Forms.ToolBarButtonStyle.DropDownButton
    Public stPushButton As System.Windows.Forms.ToolBarButtonStyle = Windows.Forms.ToolBarButtonStyle.PushButton
    Public stSeparator As System.Windows.Forms.ToolBarButtonStyle = Windows.Forms.ToolBarButtonStyle.Separator
    Public stToggleButton As System.Windows.Forms.ToolBarButtonStyle = Windows.Forms.ToolBarButtonStyle.ToggleButton
    Private tbb As New ToolBarButton

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property Enabled() As Boolean
        Get
            Return tbb.Enabled
        End Get
        Set(ByVal Value As Boolean)
            tbb.Enabled = Value
        End Set
    End Property

    Public Property ImageIndex() As Integer
        Get
            Return tbb.ImageIndex
        End Get
        Set(ByVal Value As Integer)
            ' The index points into the image list of the toolbar the button is added to.
            tbb.ImageIndex = Value
        End Set
    End Property

    Public Property ToolTipText() As String
        Get
            Return tbb.ToolTipText
        End Get
        Set(ByVal Value As String)
            tbb.ToolTipText = Value
        End Set
    End Property

    Public WriteOnly Property Menu() As ContextMenu
        Set(ByVal Value As ContextMenu)
            ' The menu is shown only for a button whose style is DropDownButton.
            tbb.DropDownMenu = Value
        End Set
    End Property

    Public Property Pushed() As Boolean
        Get
            Return tbb.Pushed
        End Get
        Set(ByVal Value As Boolean)
            tbb.Pushed = Value
        End Set
    End Property

    Public WriteOnly Property Style() As System.Windows.Forms.ToolBarButtonStyle
        Set(ByVal Value As System.Windows.Forms.ToolBarButtonStyle)
            tbb.Style = Value
        End Set
    End Property

    Public Property Value() As ToolBarButton
        Get
            Return tbb
        End Get
        Set(ByVal Button As ToolBarButton)
            ' After this, every property works on the new button. The previous button keeps the
            ' settings it had.
            tbb = Button
        End Set
    End Property

    Public Property Visible() As Boolean
        Get
            Return tbb.Visible
        End Get
        Set(ByVal Value As Boolean)
            tbb.Visible = Value
        End Set
    End Property
End Class
