' Wraps an existing Label so its text, alignment, visibility and docking can be set through
' integer codes. The constructor applies a starting alignment and records the label's size and
' position, which the Dock setter writes back whenever the label is docked to anything but Fill.
' The wrapper does not create the label, yet Dispose disposes it.
Imports System.Windows.Forms

Public Class fgLabel
    Implements IDisposable

    Private Ctrl As Label
    Private OrigHeight As Integer
    Private OrigWidth As Integer
    Private OrigTop As Integer
    Private OrigLeft As Integer

    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################
    Public Sub New(ByVal Target As Label, Optional ByVal TextAlignment As Integer = 0)
        ' Codes 0, 1 and 2 give TopLeft, TopRight and TopCenter; any other code leaves the
        ' alignment the label already had.
        Ctrl = Target
        Select Case TextAlignment
            Case 0
                Ctrl.TextAlign = Drawing.ContentAlignment.TopLeft
            Case 1
                Ctrl.TextAlign = Drawing.ContentAlignment.TopRight
            Case 2
                Ctrl.TextAlign = Drawing.ContentAlignment.TopCenter
        End Select
        ' Geometry is captured once, here; later moves are not recorded, so Dock always restores
        ' these first values.
        OrigHeight = Ctrl.Height
        OrigWidth = Ctrl.Width
        OrigTop = Ctrl.Top
        OrigLeft = Ctrl.Left
    End Sub
    '##################################################################################################################################################
    '##################################################################################################################################################
    '##################################################################################################################################################

#Region "General Properties"

    Public ReadOnly Property ControlRef() As Control
        Get
            Return Ctrl
        End Get
    End Property
    Public ReadOnly Property DLLVersion() As Double
        Get
            Return 1.0
        End Get
    End Property

#End Region ' General Properties

#Region "Field Properties"

    Public Property Text() As String
        Get
            Return Ctrl.Text
        End Get
        Set(ByVal Value As String)
            Ctrl.Text = Value
        End Set
    End Property
    Public Property TextAlignment() As Integer
        Get
            ' Returns the raw ContentAlignment value (TopLeft 1, TopCenter 2, TopRight 4), not the
            ' 0 to 2 code the setter takes, so a label set with code 1 reads back 4.
            TextAlignment = Ctrl.TextAlign
        End Get
        Set(ByVal Value As Integer)
            ' Same mapping as the constructor; values other than 0, 1 and 2 are ignored.
            Select Case Value
                Case 0
                    Ctrl.TextAlign = Drawing.ContentAlignment.TopLeft
                Case 1
                    Ctrl.TextAlign = Drawing.ContentAlignment.TopRight
                Case 2
                    Ctrl.TextAlign = Drawing.ContentAlignment.TopCenter
            End Select
        End Set
    End Property
    Public Property Visible() As Boolean
        Get
            Return Ctrl.Visible
        End Get
        Set(ByVal Value As Boolean)
            Ctrl.Visible = Value
        End Set
    End Property
    Public Property Enabled() As Boolean
        Get
            Return Ctrl.Enabled
        End Get
        Set(ByVal Value As Boolean)
            Ctrl.Enabled = Value
        End Set
    End Property

    Public Property Dock() As Integer
        Get
            ' DockStyle as Integer: None 0, Top 1, Bottom 2, Left 3, Right 4, Fill 5.
            Return Ctrl.Dock
        End Get
        Set(ByVal Value As Integer)
            Ctrl.Dock = Value
            ' For every style but Fill the recorded height, width, top and left are written back,
            ' so setting None returns the label to where it stood at construction.
            If Not Value = DockStyle.Fill Then
                Ctrl.Height = OrigHeight
                Ctrl.Width = OrigWidth
                Ctrl.Top = OrigTop
                Ctrl.Left = OrigLeft
            End If
        End Set
    End Property
#End Region

#Region "IDisposable Support"

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Ctrl Is Nothing Then
            ' Disposes the caller's Label, so the form must not use it afterwards.
            Ctrl.Dispose()
        End If
    End Sub

#End Region


End Class
