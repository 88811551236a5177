' Turns an existing TextBox into fixed-length masked input. Setting SetMaske checks the mask, then
' fills the box with a template in which each "/-.()" separator is copied and every other position
' becomes "_". From then on KeyPress edits the text itself, overwriting one placeholder per key
' and writing "_" back on backspace, while Delete is blocked so the length stays that of the mask.
' Valid and Value read the text back position by position against the mask.
Imports System.Windows.Forms

Public Class fgMaskedEdit
    Implements IDisposable

    Private MaskedEdit As String
    Private WithEvents Ctrl As TextBox

    Public Sub New(ByVal Target As TextBox, Optional ByVal TextAlignment As Integer = 0)
        Ctrl = Target
        ' TextAlign takes the HorizontalAlignment value, so 1 is Right and 2 is Center, and only
        ' then is Multiline switched on; code 0 leaves the box as it is.
        If TextAlignment = 2 Or TextAlignment = 1 Then
            Ctrl.TextAlign = TextAlignment
            Ctrl.Multiline = True
        End If
    End Sub

#Region "Edit Properties"

    Property SetMaske() As String
        Get
            Return MaskedEdit
        End Get
        Set(ByVal Value As String)
            ' An invalid mask leaves the previous mask and text untouched; a valid one rebuilds
            ' the text, erasing whatever was typed.
            If goIsMaskValid(Value) Then
                MaskedEdit = Value
                goSetMaske()
            End If
        End Set
    End Property

    ReadOnly Property Info() As String
        Get
            Dim Help As String
            Help = "0 - digit required" & vbNewLine
            Help = Help & "9 - digit optional" & vbNewLine
            Help = Help & "L - lower Case letter (a-z) required" & vbNewLine
            Help = Help & "l  - lower Case letter optional" & vbNewLine
            Help = Help & "U - upper Case letter (A-Z) required" & vbNewLine
            Help = Help & "u - upper Case letter optional" & vbNewLine
            Help = Help & "A - any Case letter required" & vbNewLine
            Help = Help & "a - any Case letter optional" & vbNewLine
            Help = Help & "D - letter OR digit required" & vbNewLine
            Help = Help & "d - letter OR digit optional" & vbNewLine
            Help = Help & "C - any char including punctuation"
            Info = Help
        End Get
    End Property

    ReadOnly Property Value() As String
        Get
            Return goStringValue()
        End Get
    End Property
    ReadOnly Property Valid() As String
        Get
            ' The Boolean result is converted to the string "True" or "False".
            Return goIsStringValid()
        End Get
    End Property

#End Region ' Edit Properties

#Region "Edit Methods"

    Private Sub Ctrl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Ctrl.KeyDown
        If e.KeyCode = Keys.Delete Then
            ' Blocking Delete keeps the text exactly as long as the mask, which the index-by-index
            ' reads below depend on.
            e.Handled = True
        End If
    End Sub

    Private Sub Ctrl_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Ctrl.KeyPress
        Dim ind As Short
        Dim sep As Short
        e.Handled = True
        ' Nonzero for backspace and for "/", "_", "-", "(" and ")"; these never reach the typing
        ' path, and since every key is suppressed above, typing one of them changes nothing.
        sep = InStr("/_-()" & Chr(8), e.KeyChar, CompareMethod.Text)
        ind = Ctrl.SelectionStart
        ' Typing needs the caret before the end of the text; at the end there is no slot left to
        ' fill.
        If sep = 0 And ind <= Ctrl.Text.Length - 1 Then
            ' Steps past fixed separators so the character lands on the next input slot. With
            ' mask "00/00" and the caret at 2, it moves to 3. Past a separator that ends the mask
            ' there is no slot, and the key is dropped.
            Do While InStr("/-.()", Ctrl.Text.Substring(ind, 1), CompareMethod.Text) >= 1
                ind = ind + 1
                If ind = Ctrl.Text.Length Then Exit Sub
            Loop
            If IsKeyValid(e.KeyChar, ind) Then
                Ctrl.Text = Ctrl.Text.Remove(ind, 1)
                Ctrl.Text = Ctrl.Text.Insert(ind, e.KeyChar)
                Ctrl.SelectionStart = ind + 1
            End If
        ElseIf e.KeyChar = Chr(8) And ind > 0 Then
            goReplaceMask(ind)
        End If
    End Sub

    Private Function IsKeyValid(ByVal key As Char, ByVal index As Short) As Boolean
        Dim bKeySet As Boolean = False
        Dim sAct As String

        ' Both cases of a mask letter accept the same keys while typing, so "9" takes a digit just
        ' as "0" does; required and optional differ only in IsStringValid.
        sAct = MaskedEdit.Substring(index, 1)
        If sAct = "0" Or sAct = "9" Then
            If Char.IsDigit(key) Then bKeySet = True
        ElseIf sAct = "L" Or sAct = "l" Then
            ' Codes 97 to 122 are ASCII a to z, and 65 to 90 below are A to Z, so accented letters
            ' fail under L, l, U and u.
            If Asc(key) > 96 And Asc(key) < 123 Then bKeySet = True
        ElseIf sAct = "U" Or sAct = "u" Then
            If Asc(key) > 64 And Asc(key) < 91 Then bKeySet = True
        ElseIf sAct = "A" Or sAct = "a" Then
            If Char.IsLetter(key) Then bKeySet = True
        ElseIf sAct = "D" Or sAct = "d" Then
            If Char.IsLetter(key) Or Char.IsDigit(key) Then bKeySet = True
        ElseIf sAct = "C" Then
            bKeySet = True
        End If
        IsKeyValid = bKeySet
    End Function
    Private Function IsStringValid(ByVal key As Char, ByVal index As Short) As Boolean
        Dim bKeySet As Boolean = False
        Dim sAct As String

        sAct = MaskedEdit.Substring(index, 1)
        ' Unlike IsKeyValid, the optional lower-case forms also accept the "_" placeholder, so an
        ' unfilled optional slot still counts as valid.
        If sAct = "0" Then
            If Char.IsDigit(key) Then bKeySet = True
        ElseIf sAct = "9" Then
            If Char.IsDigit(key) Or (key = "_") Then bKeySet = True
        ElseIf sAct = "L" Then
            If Asc(key) > 96 And Asc(key) < 123 Then bKeySet = True
        ElseIf sAct = "l" Then
            If (Asc(key) > 96 And Asc(key) < 123 Or (key = "_")) Then bKeySet = True
        ElseIf sAct = "U" Then
            If Asc(key) > 64 And Asc(key) < 91 Then bKeySet = True
        ElseIf sAct = "u" Then
            If (Asc(key) > 64 And Asc(key) < 91) Or (key = "_") Then bKeySet = True
        ElseIf sAct = "A" Then
            If Char.IsLetter(key) Then bKeySet = True
        ElseIf sAct = "a" Then
            If Char.IsLetter(key) Or (key = "_") Then bKeySet = True
        ElseIf sAct = "D" Then
            If Char.IsLetter(key) Or Char.IsDigit(key) Then bKeySet = True
        ElseIf sAct = "d" Then
            If Char.IsLetter(key) Or Char.IsDigit(key) Or (key = "_") Then bKeySet = True
        ElseIf sAct = "C" Then
            bKeySet = True
        End If
        IsStringValid = bKeySet
    End Function

    Private Sub goReplaceMask(ByVal index As Short)
        Dim b As Short

        ' index is the caret, so the character before it is cleared unless it is a separator, and
        ' the caret moves back one. Mask "00/00", text "12/3_", caret 4: position 3 holds "3" and
        ' becomes "_".
        b = InStr("/-.()", Ctrl.Text.Substring(index - 1, 1))
        If b = 0 Then
            Ctrl.Text = Ctrl.Text.Remove(index - 1, 1)
            Ctrl.Text = Ctrl.Text.Insert(index - 1, "_")
        End If
        If index > 0 Then Ctrl.SelectionStart = index - 1
    End Sub

    Private Sub goSetMaske()
        Dim a As Short
        Dim b As Short
        Ctrl.Text = ""
        ' Mask "00/99" gives the template "__/__".
        For a = 0 To MaskedEdit.Length - 1
            b = InStr("/-.()", MaskedEdit.Substring(a, 1), CompareMethod.Text)
            If b = 0 Then
                Ctrl.Text = Ctrl.Text & "_"
            Else
                Ctrl.Text = Ctrl.Text & MaskedEdit.Substring(a, 1)
            End If
        Next
    End Sub

    Private Function goIsStringValid() As Boolean
        Dim sTest As Boolean
        Dim a As Short
        Dim b As Short

        sTest = True
        ' Walks the text, which the template made as long as the mask, skipping separator
        ' positions. With mask "00/99", "12/3_" passes and "1_/34" fails at position 1.
        For a = 0 To Ctrl.Text.Length - 1
            b = InStr("/-.()", MaskedEdit.Substring(a, 1))
            If b = 0 Then
                If Not IsStringValid(Ctrl.Text.Substring(a, 1), a) Then
                    sTest = False
                    Exit For
                End If
            End If
        Next
        goIsStringValid = sTest
    End Function

    Private Function goIsMaskValid(ByVal Maske As String) As Boolean
        Dim sTest As Boolean
        Dim a As Short
        Dim b As Short

        sTest = True
        ' The first character outside the allowed set shows a message box and ends the check; an
        ' empty mask passes and yields an empty template.
        For a = 0 To Maske.Length - 1
            b = InStr("09LlUuAaDdC/-.()", Maske.Substring(a, 1))
            If b = 0 Then
                MsgBox("The char '" & Maske.Substring(a, 1) & "' is not valid!" & Chr(13) & "All valid char are: 09LlUuAaDdC/-.()", MsgBoxStyle.Exclamation)
                sTest = False
                Exit For
            End If
        Next
        goIsMaskValid = sTest
    End Function

    Private Function goStringValue() As String
        Dim a As Short
        Dim b As Short
        goStringValue = ""
        If goIsStringValid() Then
            For a = 0 To Ctrl.Text.Length - 1
                b = InStr("/-.()", MaskedEdit.Substring(a, 1))
                If b = 0 Then
                    ' IsKeyValid refuses "_" under every mask letter but "C", so unfilled slots
                    ' drop out: mask "00/99" with "12/3_" returns "123". Text that fails
                    ' goIsStringValid returns "".
                    If IsKeyValid(Ctrl.Text.Substring(a, 1), a) Then
                        goStringValue = goStringValue & Ctrl.Text.Substring(a, 1)
                    End If
                End If
            Next
        End If
    End Function

#End Region ' Edit Methods

#Region "IDisposable Support"

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Ctrl Is Nothing Then Ctrl.Dispose()
    End Sub

#End Region

End Class
