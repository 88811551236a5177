''' <summary>A small form that uses the fgControls wrappers as a caller would.</summary>
Module Example
    Sub Main()
        Dim form As New Form With {.Text = "fgControls example", .ClientSize = New Size(240, 200)}
        Dim number As New TextBox With {.Left = 10, .Top = 40, .Width = 100}
        Dim dateBox As New TextBox With {.Left = 10, .Top = 70, .Width = 100}
        form.Controls.AddRange({number, dateBox})

        ' fgTextBox takes over the existing box rather than creating one; with OnlyNumber on,
        ' typed letters, separators and minus signs are dropped.
        Dim numberOnly As New fgTextBox(number)
        numberOnly.OnlyNumber = True
        Dim dateMask As New fgMaskedEdit(dateBox)
        ' Each 0 is a digit slot and the slashes stay fixed, so the box shows underscores until
        ' all eight digits are typed.
        dateMask.SetMaske = "00/00/0000"
        Dim calendar As New fgCalendar(form, 10, 100, 150)

        Dim toolbar As New fgToolbar(form)
        For Each caption In {"Number", "Date"}
            Dim button As New fgToolBarButton
            button.Value.Text = caption
            toolbar.AddToolBarButton(button.Value)
        Next
        AddHandler toolbar.Click,
            Sub(sender, e)
                ' SelectedButton is the index in the order the buttons were added, so 0 is the
                ' Number button.
                If toolbar.SelectedButton = 0 Then
                    MsgBox("Number: " & number.Text)
                Else
                    MsgBox("Date: " & dateMask.Value & " (valid: " & dateMask.Valid & "), calendar: " & calendar.DateStr)
                End If
            End Sub
        Application.Run(form)
    End Sub
End Module
