''' <summary>
''' Drives fgMaskedEdit with typed characters to check how a mask fills and validates its wrapped
''' TextBox. A 0 slot takes a required digit and 9 an optional one. Since 12-aB passes while 12-Ab
''' fails, l takes a lowercase letter and u an uppercase one. Typed keys skip separators, surplus or
''' wrong keys are dropped, and backspace clears the last filled slot. Value is the slot text
''' without separators, and it is empty whenever Valid is "False". A bad mask brings up a modal
''' warning and leaves the old mask in place.
''' </summary>
Public Class FgMaskedEditTests
    Private ReadOnly box As New TextBox
    Private ReadOnly edit As New fgMaskedEdit(box)

    <Fact>
    Public Sub TypedKeysFillTheSlotsPastSeparators()
        edit.SetMaske = "00/00"
        Assert.Equal("__/__", box.Text)
        box.SelectionStart = 0
        Input.Type(box, "12a34")
        Assert.Equal("12/34", box.Text)
        Assert.Equal("True", edit.Valid)
        Assert.Equal("1234", edit.Value)

        Input.Type(box, ChrW(8))
        Assert.Equal("12/3_", box.Text)
        Assert.Equal("False", edit.Valid)
        Assert.Equal("", edit.Value)

        edit.SetMaske = "(00)"
        box.SelectionStart = 1
        Input.Type(box, "123")
        Assert.Equal("(12)", box.Text)
    End Sub

    <Fact>
    Public Sub OptionalSlotsMayStayEmptyAndWrongTextIsNotValid()
        edit.SetMaske = "99-lu"
        box.SelectionStart = 0
        Input.Type(box, "1")
        Assert.Equal("True", edit.Valid)
        box.Text = "12-aB"
        Assert.Equal("12aB", edit.Value)
        box.Text = "12-Ab"
        Assert.Equal("False", edit.Valid)
        Assert.Equal("", edit.Value)
    End Sub

    <Fact>
    Public Sub AWrongMaskKeepsTheOldOne()
        edit.SetMaske = "(00)"
        Dim warned As Boolean
        Input.WhenModal(Sub(message)
                            warned = True
                            message.Close()
                        End Sub)
        edit.SetMaske = "00X"
        Assert.True(warned)
        Assert.Equal("(00)", edit.SetMaske)
        Assert.Equal("(__)", box.Text)
    End Sub
End Class
