''' <summary>
''' Checks that fgMouseEvents drags its control only while the left button is down. After a press at
''' (10,5), a move to (30,15) shifts the panel by (20,10), from (100,50) to (120,60); moves before
''' the press or after the release leave it where it is. Each event's sender is an array holding the
''' wrapper and the event name.
''' </summary>
Public Class FgMouseEventsTests
    <Fact>
    Public Sub ALeftPressThenMovesDragTheControlByTheGrabOffset()
        Dim panel As New Panel With {.Left = 100, .Top = 50}
        Dim mouse As New fgMouseEvents(panel)
        Dim raised As New List(Of String)
        Dim senderOf As EventHandler = Sub(s, e)
                                           Assert.Same(mouse, s(0))
                                           raised.Add(s(1))
                                       End Sub
        AddHandler mouse.MouseDown, senderOf
        AddHandler mouse.MouseMove, senderOf
        AddHandler mouse.MouseUp, senderOf

        Input.Mouse(panel, "Move", 30, 15)
        Assert.Equal(New Point(100, 50), panel.Location)

        Input.Mouse(panel, "Down", 10, 5)
        Input.Mouse(panel, "Move", 30, 15)
        Assert.Equal(New Point(120, 60), panel.Location)
        Input.Mouse(panel, "Up", 12, 6)
        Input.Mouse(panel, "Move", 40, 40)
        Assert.Equal(New Point(120, 60), panel.Location)
        Assert.Equal({"MouseDown", "MouseMove", "MouseUp"}, raised)
        Assert.Equal(12, mouse.MousePosX)
    End Sub
End Class
