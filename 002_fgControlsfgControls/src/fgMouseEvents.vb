''' <summary>
''' Lets the user drag a control with the left mouse button, and can draw a one-pixel black frame
''' around it. A press records the grab point. Each move while that point is set shifts the control,
''' and a release clears the point. Each step stores the cursor position and raises a matching
''' event.
''' </summary>
Public Class fgMouseEvents
    Implements IDisposable

    Public Event MouseDown As EventHandler
    Public Event MouseMove As EventHandler
    Public Event MouseUp As EventHandler
    Private WithEvents Ctrl As Control
    Private pt As Point = Point.Empty
    Private xBorder As Boolean
    Private MousPosX As Integer
    Private MousPosY As Integer
    Private fgMouseDown() As Object
    Private fgMouseMove() As Object
    Private fgMouseUp() As Object

    Public Sub New(ByVal Target As System.Windows.Forms.Control, Optional ByVal Border As Boolean = False)
        MyBase.New()
        Ctrl = Target
        xBorder = Border
        ' These arrays are passed as the sender of the raised events. The event arguments are
        ' always Nothing.
        fgMouseDown = New Object() {Me, "MouseDown"}
        fgMouseMove = New Object() {Me, "MouseMove"}
        fgMouseUp = New Object() {Me, "MouseUp"}
        AddHandler Ctrl.MouseDown, AddressOf Ctrl_MouseDown
    End Sub

    Private Sub Ctrl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Only a left-button press starts a drag, holding the grab offset inside the control.
        If e.Button <> MouseButtons.Left Then Exit Sub
        pt = New Point(e.X, e.Y)
        MousPosX = e.X
        MousPosY = e.Y
        RaiseEvent MouseDown(fgMouseDown, Nothing)
    End Sub

    Private Sub Ctrl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Ctrl.MouseMove
        If pt = Point.Empty Then Exit Sub
        'Default/Standard Position
        MousPosX = e.X
        MousPosY = e.Y
        ' Example: with the grab at (10, 5), a move reported at (14, 5) shifts the control 4
        ' pixels right, which puts the grab point back under the cursor.
        Ctrl.Location = New Point(Ctrl.Left + e.X - pt.X, Ctrl.Top + e.Y - pt.Y)
        RaiseEvent MouseMove(fgMouseMove, Nothing)
    End Sub

    Private Sub Ctrl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Ctrl.MouseUp
        If e.Button <> MouseButtons.Left Then Exit Sub
        pt = Point.Empty
        MousPosX = e.X
        MousPosY = e.Y
        RaiseEvent MouseUp(fgMouseUp, Nothing)
    End Sub

    Private Sub Ctrl_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Ctrl.Paint
        ' The size is one less than the control's, because DrawRectangle covers width + 1 by
        ' height + 1 pixels.
        Dim border As New Rectangle(0, 0, Ctrl.Width - 1, Ctrl.Height - 1)
        If xBorder Then
            Using pen As New Pen(Color.Black, 1)
                e.Graphics.DrawRectangle(pen, border)
            End Using
        End If
    End Sub

    Public ReadOnly Property MousePosX() As Integer
        Get
            Return MousPosX
        End Get
    End Property

    Public ReadOnly Property MousePosY() As Integer
        Get
            Return MousPosY
        End Get
    End Property

    ''' <summary>
    ''' Disposing this wrapper disposes the dragged control itself.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Ctrl Is Nothing Then
            Ctrl.Dispose()
        End If
    End Sub
End Class
