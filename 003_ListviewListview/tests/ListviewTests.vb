Imports System.IO
Imports System.Reflection
Imports Lv = Listview.Listview.Listview
Imports Listview.Listview

''' <summary>
''' Each test gets a fresh form with one Listview. inner is the WinForms ListView that the wrapper
''' places on that form, read directly to see what the wrapper set on it.
''' </summary>
Public Class ListviewTests
    Private ReadOnly form As New Form
    Private ReadOnly list As New Lv(form, 0, 0, 200, 150)
    Private ReadOnly inner As System.Windows.Forms.ListView = form.Controls.OfType(Of System.Windows.Forms.ListView).Single()
    ''' <summary>
    ''' Supplies the sort-type values passed as AddColumn's fifth argument.
    ''' </summary>
    Private ReadOnly types As New ColumnType

    ''' <summary>
    ''' Reads one column top to bottom through Cellget, so a test can compare the row order after a
    ''' sort or removal.
    ''' </summary>
    Private Function Column(ByVal name As String) As String()
        Dim cells As New List(Of String)
        For row = 0 To list.RowCount - 1
            cells.Add(list.Cellget(name, row))
        Next
        Return cells.ToArray()
    End Function

    ''' <summary>
    ''' Calls the ListView's protected On method by reflection, so the wrapper's handlers fire as
    ''' they would for real input.
    ''' </summary>
    Private Sub Raise(ByVal method As String, ByVal e As EventArgs)
        inner.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(inner, {e})
    End Sub

    <Fact>
    Public Sub ColumnsRowsAndCells()
        ' The third argument selects the alignment: 0 is left, 1 is right and 2 is center; code 3
        ' adds no column, hence ColName(3) is "" and ColCount stays 3.
        list.AddColumn("Name", 50, 0)
        list.AddColumn("Size", 60, 1)
        list.AddColumn("Kind", 70, 2)
        list.AddColumn("None", 70, 3)
        Assert.Equal({HorizontalAlignment.Left, HorizontalAlignment.Right, HorizontalAlignment.Center},
                     inner.Columns.Cast(Of ColumnHeader).Select(Function(c) c.TextAlign).ToArray())
        Assert.Equal("Kind", list.ColName(2))
        Assert.Equal("", list.ColName(3))

        ' A row with four values keeps only three cells, one per column.
        list.AddRow("a", "1", "x", "dropped")
        list.AddRow("b", "2")
        list.AddRow("alone")
        Assert.Equal(3, list.RowCount)
        Assert.Equal(3, inner.Items(0).SubItems.Count)
        ' Column names match regardless of case, as "KIND", "size" and "name" show.
        Assert.Equal("x", list.Cellget("KIND", 0))
        list.Cellset("size", 1, "20")
        Assert.Equal("20", list.Cellget("Size", 1))
        list.ColWidthSet("name", 90)
        Assert.Equal(90, list.ColWidthget("Name"))

        list.RemoveRow(0)
        Assert.Equal({"b", "alone"}, Column("Name"))
        ' RemoveAllRows keeps the columns; Clear removes them too.
        list.RemoveAllRows()
        Assert.Equal(0, list.RowCount)
        Assert.Equal(3, list.ColCount)
        list.Clear()
        Assert.Equal(0, list.ColCount)
    End Sub

    <Fact>
    Public Sub CheckBoxesTickAndRemoveRowsOnlyWhenShown()
        list.AddColumn("Name")
        For Each name In {"a", "b", "c"}
            list.AddRow(name, "")
        Next
        ' While CheckBoxes is off, checking calls leave every row unchecked.
        list.CheckAllRows()
        list.CheckRow(1)
        Assert.False(list.CheckedRow(1))

        list.CheckBoxes = True
        list.CheckRow(0)
        list.CheckRow(2)
        list.UnCheckRow(0)
        Assert.Equal({False, False, True}, {list.CheckedRow(0), list.CheckedRow(1), list.CheckedRow(2)})
        list.RemoveCheckedRows()
        Assert.Equal({"a", "b"}, Column("Name"))
        list.CheckAllRows()
        list.RemoveCheckedRows()
        Assert.Equal(0, list.RowCount)
    End Sub

    <Fact>
    Public Sub SortColumnOrdersByTheColumnType()
        ' Omitted width and alignment take their defaults; True makes the column sortable and the
        ' fifth argument sets how its cells compare.
        list.AddColumn("Name", , , True, types.NText)
        list.AddColumn("Size", , , True, types.Filesize)
        list.AddColumn("Count", , , True, types.Int)
        list.AddColumn("Date", , , True, types.cDateTime)
        list.AddRow("b", "2KB", "10", New DateTime(2020, 5, 1).ToString())
        list.AddRow("c", "900B", "9", New DateTime(2021, 1, 1).ToString())
        list.AddRow("a", "1.5M", "100", New DateTime(2019, 12, 31).ToString())
        list.AddRow("d", "1GB", "-1", New DateTime(2020, 4, 30).ToString())

        list.SortColumn(0, True)
        Assert.Equal({"a", "b", "c", "d"}, Column("Name"))
        list.SortColumn(1, True)
        ' Filesize compares by unit, so 900B < 2KB < 1.5M < 1GB gives c, b, a, d.
        Assert.Equal({"c", "b", "a", "d"}, Column("Name"))
        list.SortColumn(1, False)
        Assert.Equal({"d", "a", "b", "c"}, Column("Name"))
        list.SortColumn(2, True)
        ' Int compares numerically, -1 < 9 < 10 < 100; a text sort would put "10" before "9".
        Assert.Equal({"d", "c", "b", "a"}, Column("Name"))
        list.SortColumn(3, False)
        ' cDateTime compares the cells as dates, newest first here.
        Assert.Equal({"c", "b", "d", "a"}, Column("Name"))
        list.TableSort("Name DESC")
        Assert.Equal({"d", "c", "b", "a"}, Column("Name"))
        ' Row e has no size or count: the Filesize sort puts its empty cell first, while the Int
        ' sort throws, and the cursor must still be back to Default afterwards.
        list.AddRow("e")
        list.SortColumn(1, True)
        Assert.Equal("e", list.Cellget("Name", 0))
        Assert.ThrowsAny(Of Exception)(Sub() list.SortColumn(2, True))
        Assert.Equal(Cursors.Default, Cursor.Current)
    End Sub

    <Fact>
    Public Sub SavedCsvLoadsBackWithItsHeader()
        Dim file As String = Path.GetTempFileName()
        list.AddColumn("Name")
        list.AddColumn("Note")
        list.AddRow("a,b", "plain")
        list.AddRow("say ""hi""", "x")
        ' With True the header line comes first; a field holding the separator or a quote is
        ' wrapped in quotes with inner quotes doubled.
        list.SaveCSV(file, ","c, True)
        Assert.Equal("Name,Note" & vbCrLf & """a,b"",plain" & vbCrLf & """say """"hi"""""",x" & vbCrLf,
                     IO.File.ReadAllText(file))

        Dim loaded As New Lv(form, 0, 0, 200, 150)
        ' True for the header turns the first line into column names; the last True builds the
        ' list from the file.
        loaded.LoadCSV(file, ","c, True, True)
        Assert.Equal({"Name", "Note"}, {loaded.ColName(0), loaded.ColName(1)})
        Assert.Equal(2, loaded.RowCount)
        Assert.Equal("a,b", loaded.Cellget("Name", 0))
        Assert.Equal("plain", loaded.Cellget("Note", 0))

        Assert.Equal("say ""hi""", loaded.Cellget("Name", 1))
        Assert.Equal("x", loaded.Cellget("Note", 1))

        ' With the last argument False the existing columns stay and the file's two data rows are
        ' appended to the two already there.
        list.LoadCSV(file, ","c, True, False)
        Assert.Equal(2, list.ColCount)
        Assert.Equal(4, list.RowCount)

        list.AddRow("short")
        ' A row shorter than the columns is written with empty fields, so "short" ends in a
        ' separator.
        list.SaveCSV(file, ","c, False)
        Assert.EndsWith("x" & vbCrLf & "short," & vbCrLf, IO.File.ReadAllText(file))
        IO.File.WriteAllText(file, "c,""d""" & vbCrLf)
        ' The quotes around d are removed, and the line is appended as the third row.
        loaded.LoadCSV(file, ","c, False, False)
        Assert.Equal({"c", "d"}, {loaded.Cellget("Name", 2), loaded.Cellget("Note", 2)})

        IO.File.WriteAllText(file, "")
        ' An empty file with a header expected throws, yet the cursor is restored.
        Assert.ThrowsAny(Of Exception)(Sub() loaded.LoadCSV(file, ","c, True, True))
        Assert.Equal(Cursors.Default, Cursor.Current)
        ' Opening with FileShare.None fails if an earlier save or load still held the file open.
        IO.File.Open(file, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Dispose()
        IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub SelectRowSelectsOneRowUnlessMultiSelect()
        list.AddColumn("Name")
        For Each name In {"a", "b", "c"}
            list.AddRow(name)
        Next
        Assert.False(list.MultiSelect)
        list.SelectRow(1)
        ' Without MultiSelect, selecting row 0 deselects row 1.
        list.SelectRow(0)
        Assert.Equal({0}, inner.SelectedIndices.Cast(Of Integer))
        ' An index past the end selects the last row, index 2.
        list.SelectRow(9)
        Assert.Equal(2, list.SelectedRow)
        inner.Items(0).Selected = True
        Assert.Equal({0}, inner.SelectedIndices.Cast(Of Integer))

        list.MultiSelect = True
        Assert.True(list.MultiSelect)
        inner.Items(2).Selected = True
        Assert.Equal(2, list.SelectedIndicesCount())
    End Sub

    <Fact>
    Public Sub AddRowShadesRowsAlternately()
        list.AddColumn("Name")
        ' Rows are shaded by position, starting with the second color: row 0 is LightGray, row 1
        ' White, row 2 LightGray.
        list.SetRowColor(Color.White, Color.LightGray)
        For Each name In {"a", "b", "c"}
            list.AddRow(name, "")
        Next
        Assert.Equal({Color.LightGray, Color.White, Color.LightGray},
                     inner.Items.Cast(Of ListViewItem).Select(Function(i) i.BackColor).ToArray())
    End Sub

    <Fact>
    Public Sub EventsTellTheListAndTheEventName()
        Dim other As New TextBox
        form.Controls.Add(other)
        form.Show()
        Dim raised As New List(Of String)
        ' Every event passes an array as sender: the wrapper first, then the event name.
        Dim handler As EventHandler = Sub(s, e)
                                          Assert.Same(list, s(0))
                                          raised.Add(s(1))
                                      End Sub
        AddHandler list.DoubleClick, handler
        AddHandler list.SelectionChanged, handler
        AddHandler list.ColumnClick, handler
        AddHandler list.Focused, handler
        AddHandler list.ContextClick, handler
        list.AddColumn("Plain")
        list.AddColumn("Sorted", , , True)
        list.AddRow("a", "1")
        list.AddRow("b", "2")

        inner.Items(1).Selected = True
        Assert.Equal(1, list.SelectedRow)
        Raise("OnItemActivate", EventArgs.Empty)
        Raise("OnColumnClick", New ColumnClickEventArgs(0))
        ' Only column 1 was made sortable, so the click on column 0 raises nothing and the one
        ' ColumnClick sets SelectedColumn to 1.
        Raise("OnColumnClick", New ColumnClickEventArgs(1))
        Assert.Equal(1, list.SelectedColumn)
        ' Moving focus away first makes the next Focus raise Focused.
        other.Focus()
        list.Focus()

        ' "OPEN" repeats "Open" apart from case and is skipped, while each "-" separator is kept.
        For Each name In {"Open", "-", "OPEN", "-", "Delete"}
            list.AddContextMenu(name)
        Next
        Assert.Equal({"Open", "-", "-", "Delete"}, inner.ContextMenu.MenuItems.Cast(Of MenuItem).Select(Function(m) m.Text).ToArray())
        ' Clicking the fourth item, Delete, stores its name and raises ContextClick.
        inner.ContextMenu.MenuItems(3).PerformClick()
        Assert.Equal("Delete", list.SelectedContextMenu)
        Assert.Equal({"SelectionChanged", "DoubleClick", "ColumnClick", "Focused", "ContextClick"}, raised)
    End Sub

    <Fact>
    Public Sub SystemIconsComeInTheirSizes()
        ' Each getter returns the system icon for the file name at its size: 16 pixels for small
        ' and 32 for large.
        Dim icons As New LvSysImageList
        Assert.Equal({16, 32, 16, 32}, {icons.GetSystemIconSmall("a.txt").Width, icons.GetSystemIconLarge("a.txt").Width,
                                        icons.GetSystemIconSmallSelected("a.txt").Height, icons.GetSystemIconLargeSelected("a.txt").Height})
    End Sub
End Class
