''' <summary>
''' Shows the Visual Basic input dialog and returns the entered text.
''' </summary>
Public Class fgInputBox

    Public Sub New()
        MyBase.New()
    End Sub

    Public Function Input(ByVal Prompt As String, ByVal Titel As String, ByVal DefaultString As String) As String
        Return InputBox(Prompt, Titel, DefaultString)
    End Function

End Class
