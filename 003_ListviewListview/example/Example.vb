''' <summary>A form with a Listview of three columns and check boxes; a double-click shows the row's first cell.</summary>
Module Example
    Sub Main()
        Dim form As New Form With {.Text = "Listview example", .ClientSize = New Size(240, 220)}
        Dim shown As New Label With {.Left = 5, .Top = 190, .Width = 230}
        form.Controls.Add(shown)
        Dim list As New Listview.Listview.Listview(form, 5, 5, 230, 180)
        list.AddColumn("Name", 100)
        list.AddColumn("Type", 50)
        list.AddColumn("Size", 70, 1)
        list.AddRow("readme", "txt", "2K")
        list.AddRow("photo", "jpg", "1.5M")
        list.AddRow("notes", "doc", "800B")
        list.CheckBoxes = True
        list.FullRowSelect = True
        AddHandler list.DoubleClick, Sub(sender, e) shown.Text = "Double-clicked: " & list.Cellget("Name", list.SelectedRow)
        Application.Run(form)
    End Sub
End Module
