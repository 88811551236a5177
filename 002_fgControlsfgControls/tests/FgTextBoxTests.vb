''' <summary>
''' Checks fgTextBox's typing filters by sending characters straight to the shown box. sep is the
''' culture's decimal separator, taken as the second character of 0.5 as text. OnlyNumber keeps
''' digits, plus one leading minus only with AllowNegative. OnlyDecimal also allows one separator
''' and, when focus leaves, pads to Decimals places, so -1.5 becomes -1.500. OnlyLetter keeps ASCII
''' letters and backspace. Setting one mode turns the others off, and with none set any character
''' passes. IgnoreKey(True) blocks every typed key and Delete until it is turned off.
''' </summary>
Public Class FgTextBoxTests
    Private ReadOnly form As New Form
    Private ReadOnly box As New TextBox
    Private ReadOnly other As New TextBox
    Private ReadOnly wrapper As fgTextBox
    Private ReadOnly sep As String = Mid(0.5.ToString, 2, 1)

    Public Sub New()
        form.Controls.Add(box)
        form.Controls.Add(other)
        wrapper = New fgTextBox(box)
        form.Show()
    End Sub

    <Fact>
    Public Sub OnlyNumberTakesDigitsAndALeadingMinusOnlyWhenAllowed()
        wrapper.OnlyNumber = True
        Input.Type(box, "1a2" & sep & "3-")
        Assert.Equal("123", box.Text)

        box.Text = ""
        Input.Type(box, "-5")
        Assert.Equal("5", box.Text)

        wrapper.AllowNegative = True
        box.Text = ""
        Input.Type(box, "-5-")
        Assert.Equal("-5", box.Text)
    End Sub

    <Fact>
    Public Sub IgnoreKeyBlocksEveryKeyAndDelete()
        box.Text = "abc"
        box.SelectionStart = 0
        wrapper.IgnoreKey(True)
        Input.Type(box, "x1")
        Input.KeyDown(box, Keys.Delete)
        Assert.Equal("abc", box.Text)

        wrapper.IgnoreKey(False)
        Input.Type(box, "x")
        Assert.Equal("xabc", box.Text)
    End Sub

    <Fact>
    Public Sub OnlyDecimalTakesOneSeparatorAndFormatsWhenValidated()
        wrapper.OnlyDecimal = True
        wrapper.Decimals = 3
        box.Focus()
        Input.Type(box, "-1" & sep & "5" & sep & "x")
        Assert.Equal("-1" & sep & "5", box.Text)
        other.Focus()
        Assert.Equal("-1" & sep & "500", box.Text)
    End Sub

    <Fact>
    Public Sub OnlyLetterTakesAsciiLettersAndModesExcludeEachOther()
        wrapper.OnlyNumber = True
        wrapper.OnlyLetter = True
        Assert.False(wrapper.OnlyNumber)
        Input.Type(box, "aZ1é-" & ChrW(8))
        Assert.Equal("a", box.Text)

        wrapper.OnlyDecimal = True
        Assert.False(wrapper.OnlyLetter)
        wrapper.OnlyDecimal = False
        Input.Type(box, "1é")
        Assert.Equal("a1é", box.Text)
    End Sub
End Class
