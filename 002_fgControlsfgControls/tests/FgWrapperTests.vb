''' <summary>
''' Exercises the smaller wrappers through their public members and the WinForms controls they place
''' on a form. fgImageList scales each added bitmap or icon to the size set, 8 wide here. fgLabel's
''' second argument picks the alignment, 2 giving TopCenter, and its Dock remembers the bounds from
''' construction and restores them on DockStyle.None. fgCalendar holds its value as text and as
''' ticks; setting TimeStr changes only the time. The format codes 3, 1, 2 and 7 give Time, Short,
''' Long and Short pickers, in the order the pickers are made. fgToolbar sets SelectedButton to the
''' index of the pressed button and raises Click with an array of itself and "Click" as sender;
''' Enabled(False) turns off every button. fgInputBox.Input blocks on a modal box, so WhenModal
''' types into it and presses OK before the call returns.
''' </summary>
Public Class FgWrapperTests
    <Fact>
    Public Sub ImageListHoldsImagesAtItsSize()
        Dim list As New fgImageList
        list.SetImagesSize(8, 4)
        list.ImgAdd(New Bitmap(20, 20))
        list.IcoAdd(SystemIcons.Application)
        Assert.Equal(2, list.count())
        Assert.Equal(4, list(1))
        Assert.Equal(8, list.Item(0).Width)
        list.RemoveAt(0)
        Assert.Equal(1, list.Value.Images.Count)
        list.clear()
        Assert.Equal(0, list.count())
    End Sub

    <Fact>
    Public Sub LabelDockPutsBackTheBoundsFromConstructionUnlessFill()
        Dim form As New Form With {.ClientSize = New Size(300, 200)}
        Dim label As New Label With {.Bounds = New Rectangle(10, 20, 50, 15)}
        form.Controls.Add(label)
        Dim wrapper As New fgLabel(label, 2)
        Assert.Equal(ContentAlignment.TopCenter, label.TextAlign)
        wrapper.Dock = DockStyle.Fill
        Assert.Equal(New Size(300, 200), label.Size)
        wrapper.Dock = DockStyle.None
        Assert.Equal(New Rectangle(10, 20, 50, 15), label.Bounds)
    End Sub

    <Fact>
    Public Sub CalendarGivesTheDateSetAndTakesTheFormatCodes()
        Dim form As New Form
        Dim calendar As New fgCalendar(form, 0, 0, 100, 3)
        Dim moment As New DateTime(2024, 3, 5, 14, 30, 15)
        calendar.Value = moment.ToString()
        Assert.Equal(moment.Ticks, calendar.Ticks)
        Assert.Equal(CStr(moment), calendar.Value)
        Assert.Equal(CStr(moment.Date), calendar.DateStr)
        Assert.Equal(moment.ToLongTimeString, calendar.TimeStr)
        calendar.TimeStr = "09:05"
        Assert.Equal(New DateTime(2024, 3, 5, 9, 5, 0).Ticks, calendar.Ticks)

        Dim formats = {DateTimePickerFormat.Time, DateTimePickerFormat.Short, DateTimePickerFormat.Long, DateTimePickerFormat.Short}
        For Each code In {1, 2, 7}
            Dim other As New fgCalendar(form, 0, 0, 100, code)
        Next
        Assert.Equal(formats, form.Controls.Cast(Of DateTimePicker).Select(Function(p) p.Format).ToArray())
    End Sub

    <Fact>
    Public Sub ToolbarButtonClickSetsSelectedButtonAndRaisesClick()
        Dim form As New Form
        Dim toolbar As New fgToolbar(form)
        Dim buttons = {New fgToolBarButton, New fgToolBarButton}
        For Each b In buttons
            b.Value.Text = "Button"
            toolbar.AddToolBarButton(b.Value)
        Next
        Dim sender As Object = Nothing
        AddHandler toolbar.Click, Sub(s, e) sender = s
        form.Show()
        Dim bar As ToolBar = form.Controls(0)
        Dim r As Rectangle = buttons(1).Value.Rectangle
        Input.Mouse(bar, "Down", r.X + r.Width \ 2, r.Y + r.Height \ 2)
        Input.Mouse(bar, "Up", r.X + r.Width \ 2, r.Y + r.Height \ 2)
        Assert.Equal(1, toolbar.SelectedButton)
        Assert.Equal({toolbar, "Click"}, sender)

        toolbar.Enabled(False)
        Assert.All(buttons, Sub(b) Assert.False(b.Enabled))
    End Sub

    <Fact>
    Public Sub InputBoxReturnsWhatWasTyped()
        Input.WhenModal(Sub(box)
                            box.Controls.OfType(Of TextBox).Single().Text = "typed"
                            box.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick()
                        End Sub)
        Assert.Equal("typed", New fgInputBox().Input("Name?", "Title", "default"))
    End Sub
End Class
