Imports System.Reflection

''' <summary>
''' Sends window messages into a control's own WndProc, as the system does for typed keys and the
''' mouse, so that the control and every handler on it react as to real input.
''' </summary>
Module Input
    Private Const WM_KEYDOWN As Integer = &H100
    Private Const WM_CHAR As Integer = &H102
    Private Const WM_MOUSEMOVE As Integer = &H200
    Private Const WM_LBUTTONDOWN As Integer = &H201
    Private Const WM_LBUTTONUP As Integer = &H202

    Sub Send(ByVal c As Control, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer)
        Dim m As Message = Message.Create(c.Handle, msg, New IntPtr(wParam), New IntPtr(lParam))
        Dim args() As Object = {m}
        GetType(Control).GetMethod("WndProc", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, args)
    End Sub

    Sub Type(ByVal c As Control, ByVal text As String)
        For Each ch As Char In text
            Send(c, WM_CHAR, AscW(ch), 1)
        Next
    End Sub

    Sub KeyDown(ByVal c As Control, ByVal key As Keys)
        Send(c, WM_KEYDOWN, key, 1)
    End Sub

    Sub Mouse(ByVal c As Control, ByVal msg As String, ByVal x As Integer, ByVal y As Integer)
        Dim code As Integer = If(msg = "Down", WM_LBUTTONDOWN, If(msg = "Up", WM_LBUTTONUP, WM_MOUSEMOVE))
        Send(c, code, If(msg = "Up", 0, 1), (y << 16) Or x)
    End Sub

    ''' <summary>Answers the next modal window that opens: answer receives it once it shows.</summary>
    Sub WhenModal(ByVal answer As Action(Of Form))
        Dim t As New Timer With {.Interval = 50}
        Dim count As Integer = Application.OpenForms.Count
        AddHandler t.Tick, Sub()
                               If Application.OpenForms.Count > count Then
                                   t.Stop()
                                   answer(Application.OpenForms(Application.OpenForms.Count - 1))
                               End If
                           End Sub
        t.Start()
    End Sub
End Module
