' Wraps a Windows Forms ListView that the constructor creates and places on a given parent
' control, and exposes columns, rows, cells, check boxes, views and a context menu through calls
' that take row indexes or case-insensitive header names. Events of the inner ListView are turned
' into this class's own events, each raised with an object array holding this instance and the
' event's name as sender and Nothing as arguments; handlers then read state such as SelectedRow,
' SelectedColumn or SelectedContextMenu. Rows can be loaded from and saved to delimited text with
' quoting, and sorted by one column through SortWrapper and its comparer. Alternating row
' backgrounds come from ZeileEinfarben, which AddRow, RemoveRow, LoadCSV, SortColumn and the View
' setter call. Turning multi-selection on or off changes both the managed control and the native
' window style through Windows CE coredll calls.
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices

Public Class Listview : Implements IDisposable

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below receive this ListView's events.
    ''' </summary>
    Private WithEvents LV As Windows.Forms.ListView '// Listview
    '//ClickEvent
    Event SelectionChanged As EventHandler
    ''' <summary>
    ''' Raised from LV_ColumnClick only for headers whose Sortierbar flag is set; the index of the
    ''' clicked column is kept in ColumnClicked.
    ''' </summary>
    Event ColumnClick As EventHandler
    ''' <summary>
    ''' Each event* array is built once in the constructor as {Me, event name} and passed as the
    ''' sender of the matching event.
    ''' </summary>
    Private eventClickObject() As Object '// EventDaten
    Private eventColumnClick() As Object
    ''' <summary>
    ''' selecteditem is the last row index this class recorded, from selection changes, SelectRow,
    ''' RemoveRow or clearing; selectnummer counts selected rows found in a scan, which stops at the
    ''' first one, so it is 0 or 1.
    ''' </summary>
    Private selecteditem, selectnummer As Integer
    Private ColumnClicked As Integer '// Spalte die geklickt wurde
    '//Zeile einfärben
    Private Color1, Color2 As Color
    '//DoubleClickEvent
    Event DoubleClick As EventHandler
    Private eventDoubleClick() As Object
    Event Focused As EventHandler	'// Listview bekommt Fokus
    Private eventFocused() As Object
    '//Popup Menu
    Private ContextMenuClick() As Object
    ''' <summary>
    ''' Assigned to LV.ContextMenu in the constructor; AddContextMenu adds its entries.
    ''' </summary>
    Private WithEvents ContextMenu1 As ContextMenu	'// Popup-Menü
    Event ContextClick As EventHandler
    ''' <summary>
    ''' Text of the last clicked context menu entry, set by CMenuClick before ContextClick is
    ''' raised.
    ''' </summary>
    Private ContextMenuText As String
    '//Ansichten
    Public ViewAsDetails As View
    ''' <summary>
    ''' Together with ViewAsDetails above, these hold the View values set in the constructor, for
    ''' passing to the View property.
    ''' </summary>
    Public ViewAsSmallIcon As View
    Public ViewAsLargeIcon As View
    Public ViewAsList As View
    '//Win CE
    Private Declare Function GetWindowLong _
        Lib "coredll" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' GetWindowLong and SetWindowLong come from coredll, the Windows CE system library; the
    ''' MultiSelect setter is their only caller.
    ''' </summary>
    Private Declare Function SetWindowLong _
        Lib "coredll" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, _
        ByVal dwNewLong As Integer) As Integer

    ''' <summary>
    ''' Index of the window style value for GetWindowLong and SetWindowLong.
    ''' </summary>
    Private Const GWL_STYLE As Integer = -16
    ''' <summary>
    ''' List-view style bit that limits the control to one selected row.
    ''' </summary>
    Private Const LVS_SINGLESEL As Integer = &H4

    ''' <summary>
    ''' Builds the ListView at the given position and size in Details view, adds it to the parent's
    ''' Controls, and prepares the event sender arrays, the context menu and the view values.
    ''' </summary>
    Sub New(ByVal FormName As Control, ByVal Left As Integer, ByVal Top As Integer _
            , ByVal Width As Integer, ByVal Height As Integer)
        '// Listview erstellen
        LV = New Windows.Forms.ListView
        With LV
            .View = View.Details : .Left = Left : .Top = Top : .Width = Width : .Height = Height
            ' This is the class's own MultiSelect property, not the ListView's, so it also writes
            ' the native style; LV must already exist here.
            MultiSelect = False
        End With
        ' Both colors start white, and AddRow and SortColumn skip recoloring while both stay
        ' white.
        SetRowColor(Color.White, Color.White)
        '//Listview einfügen
        FormName.Controls.Add(LV)

        '//EventObject
        eventClickObject = New Object() {Me, "SelectionChanged"}
        eventDoubleClick = New Object() {Me, "DoubleClick"}
        eventFocused = New Object() {Me, "Focused"}
        '//Contextmenü
        ContextMenu1 = New ContextMenu
        LV.ContextMenu = ContextMenu1
        ContextMenuClick = New Object() {Me, "ContextClick"}
        '//Header-Click
        eventColumnClick = New Object() {Me, "ColumnClick"}
        '//Ansichten
        ViewAsDetails = View.Details
        ViewAsSmallIcon = View.SmallIcon
        ViewAsLargeIcon = View.LargeIcon
        ViewAsList = View.List
    End Sub

    Private Sub LV_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) _
            Handles LV.MouseUp

        ' Only the right button opens the menu, placed at the pointer position in the ListView's
        ' coordinates.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            ContextMenu1.Show(LV, New Point(e.X, e.Y))
        End If

    End Sub

    Private Sub LV_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) _
            Handles LV.ItemActivate

        ' Bound to ItemActivate, so item activation, not every raw double-click on the control,
        ' raises DoubleClick.
        RaiseEvent DoubleClick(eventDoubleClick, Nothing)

    End Sub

    Private Sub Lv_Focused(ByVal sender As Object, ByVal e As EventArgs) _
            Handles LV.GotFocus

        ' Passes the inner control's GotFocus through as Focused.
        RaiseEvent Focused(eventFocused, Nothing)

    End Sub

    Private Sub LV_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles LV.SelectedIndexChanged

        ' When the list has no items, LvItem keeps this unattached item, whose Index is -1.
        Dim LvItem As ListViewItem = New ListViewItem
        '// Kein Item selektiert 
        selectnummer = 0
        ' Finds the first selected item and records its index in selecteditem; later selected
        ' items are not counted.
        For Each LvItem In LV.Items
            If LvItem.Selected = True Then
                selectnummer = selectnummer + 1
                selecteditem = LvItem.Index
                Exit For
            End If
        Next
        Try
            ' Nothing is raised when no row is selected, and selecteditem then keeps its previous
            ' value.
            If selectnummer = 0 Or LvItem.Index = -1 Then
                Exit Sub
            End If

            RaiseEvent SelectionChanged(eventClickObject, Nothing)

        Catch ex As Exception

            ' An exception thrown by a SelectionChanged handler is caught here and dropped.
            Exit Sub

        End Try

    End Sub

    ''' <summary>
    ''' Reads a delimited file line by line into rows; with HeaderExist the first line is a header,
    ''' and with CreateColumns its fields also become columns.
    ''' </summary>
    Public Sub LoadCSV(ByVal Filename As String, ByVal Separator As Char _
            , ByVal HeaderExist As Boolean, ByVal CreateColumns As Boolean)

        Dim strings() As String
        Dim strs As String
        Dim strZeile() As String
        Dim i, ii, p As Integer
        ' The file is read as UTF-8 and opened before the Try, so an open failure leaves the
        ' cursor untouched.
        Dim reader As New StreamReader(Filename, System.Text.Encoding.UTF8)
        ' The double quote character used to detect and strip quoted fields.
        Dim c As Char = Chr(34)

        CursorBusy(True)
        ' A failure while reading still closes the file, ends the update and resets the cursor.
        Try
            '// Header vorhanden
            If HeaderExist Then
                ' The header line is consumed even when CreateColumns is False, so it never
                ' becomes a row.
                strs = reader.ReadLine
                If CreateColumns Then
                    '// Spalten hinzufügen
                    strZeile = strs.Split(Separator)
                    For i = 0 To UBound(strZeile)
                        ' Columns built from a header get width -3 and the AddColumn defaults for
                        ' the other arguments.
                        AddColumn(strZeile(i), -3)
                    Next
                End If
            End If

            ' Redraw is held until EndUpdate in the Finally block, so rows are not painted one by
            ' one.
            LV.BeginUpdate()
            Do
                strs = reader.ReadLine
                '// eingelesene Zeile in strings auftrennen
                If strs IsNot Nothing Then
                    strZeile = strs.Split(Separator)
                    ' One slot per raw piece; merged quoted fields leave the last slots unused.
                    ReDim strings(UBound(strZeile))

                    i = 0 : ii = 0
                    Do
                        ' InStr is 1-based, so p = 1 means the piece starts with a quote and p = 0
                        ' means it holds none.
                        p = InStr(strZeile(i), c, CompareMethod.Text)
                        ' With a comma separator, a piece that begins with a double quote is joined
                        ' to the next pieces until its quotes pair up; the enclosing quotes are
                        ' stripped and doubled ones become one, so a,"b,c",d gives the cells a, b,c
                        ' and d. With any other separator, quotes are kept as read.
                        If p <> 1 Or Separator <> "," Then
                            strings(ii) = strZeile(i)
                        Else
                            '// Anführungszeichen entfernen
                            strings(ii) = strZeile(i)
                            ' Each piece merged is skipped, so ii falls behind i.
                            Do While (Len(strings(ii)) - Len(Replace(strings(ii), c, ""))) Mod 2 = 1 And i < UBound(strZeile)
                                ' The quote count is the length lost when quotes are removed; an
                                ' odd count means the field's closing quote is still in a later
                                ' piece.
                                i = i + 1
                                strings(ii) = strings(ii) & Separator & strZeile(i)
                            Loop
                            ' Mid drops the first and last character, the enclosing quotes.
                            strings(ii) = Replace(Mid(strings(ii), 2, Len(strings(ii)) - 2), c & c, c)
                        End If
                        ii = ii + 1
                        i = i + 1
                    Loop Until i > UBound(strZeile)

                    '// Zeile Zusammensetzen
                    With LV.Items.Add(New ListViewItem(strings(0)))
                        ' The first cell becomes the item text; further cells become subitems only
                        ' up to the current column count, so extra cells are dropped and with no
                        ' columns only the first cell is kept.
                        For ii = 1 To LV.Columns.Count - 1
                            If ii <= UBound(strings) Then
                                .SubItems.Add(strings(ii))
                            End If
                        Next
                    End With
                End If

            Loop Until strs Is Nothing
        Finally
            reader.Close()

            ' Rows are recolored after every load, whatever the colors.
            ZeileEinfarben(Color1, Color2)
            LV.EndUpdate()

            CursorBusy(False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns Text followed by sep, wrapped in quotes with inner quotes doubled when it holds any
    ''' of problemChars. For example a"b with comma as sep becomes "a""b", plus the comma.
    ''' </summary>
    Private Function Word(ByVal Text As String, ByVal problemChars() As Char _
            , ByVal sep As Char) As String
        '// Anführungszeichen einsetzen

        If Text.IndexOfAny(problemChars) > -1 Then
            Text = """" & Text & """"
            Dim n As Integer
            ' The search starts at 1 to skip the opening quote, and the loop stops at the closing
            ' quote at Length - 1.
            n = Text.IndexOf(""""c, 1)
            While n > -1 AndAlso n < Text.Length - 1
                Text = Text.Insert(n, """")
                ' n + 2 steps past the pair just formed, so the inserted quote is not doubled
                ' again.
                n = Text.IndexOf("""", n + 2)
            End While
        End If

        Return (Text & sep)

    End Function

    ''' <summary>
    ''' Writes the optional header line and then every row as delimited text, each field passed
    ''' through Word and each line ended with CR LF.
    ''' </summary>
    Public Sub SaveCSV(ByVal fileName As String, ByVal sep As Char, ByVal includeHeader As Boolean)

        Dim rowsTotal As Integer = Me.RowCount
        Dim colsTotal As Integer = Me.ColCount
        Dim sb As New StringBuilder
        '// sep, Anführungszeichen und Zeilenumbruch als Begrenzer
        Dim problemChars() As Char = ("""" & vbCrLf & sep).ToCharArray

        Using sw As New StreamWriter(fileName, False, System.Text.Encoding.UTF8)
            Dim col As Integer

            '// Header anfügen
            For col = 0 To colsTotal - 1
                If includeHeader Then
                    sb.Append(Word(LV.Columns(col).Text, problemChars, sep))
                End If
            Next

            '// Neue Zeile anfügen
            If includeHeader Then
                '// letztes Trennzeichen durch Zeilenumbruch ersetzen
                sb.Chars(sb.Length - 1) = ControlChars.Cr
                ' The trailing separator from the last Word call has just been overwritten with
                ' CR; LF completes the line end.
                sb.Append(ControlChars.Lf)
            End If

            ' SubItems(0) holds the item's own text, so column 0 writes the row's first cell.
            For Each LvItem As ListViewItem In LV.Items
                For col = 0 To colsTotal - 1
                    ' A row with fewer subitems than columns gets empty cells for the rest.
                    sb.Append(Word(If(col < LvItem.SubItems.Count, LvItem.SubItems(col).Text, ""), problemChars, sep))
                Next
                '// Neue Zeile anfügen
                sb.Chars(sb.Length - 1) = ControlChars.Cr
                sb.Append(ControlChars.Lf)

            Next

            ' The whole file is built in memory and written in one call; the Using block closes
            ' the writer.
            sw.Write(sb)
        End Using

    End Sub

    ''' <summary>
    ''' A color equal to the Color default, Nothing, leaves the stored color unchanged. New colors
    ''' are only shown at the next recolor, for example through AddRow, RemoveRow or LoadCSV.
    ''' </summary>
    Public Sub SetRowColor(ByVal RowColor1 As Color, ByVal RowColor2 As Color)

        If RowColor1 <> Nothing Then
            Color1 = RowColor1
        End If
        If RowColor2 <> Nothing Then
            Color2 = RowColor2
        End If

    End Sub

    ''' <summary>
    ''' TextAlignment 0, 1 and 2 give left, right and centered text; any other value adds no column.
    ''' ClickSort becomes the header's Sortierbar flag, which decides whether a header click raises
    ''' ColumnClick.
    ''' </summary>
    Public Sub AddColumn(ByVal Text As String _
                         , Optional ByVal ColumnWidth As Integer = -2 _
                         , Optional ByVal TextAlignment As Integer = 0 _
                         , Optional ByVal ClickSort As Boolean = False _
                         , Optional ByVal ColType As Integer = 11)

        If TextAlignment = 0 Then
            LV.Columns.Add(New ColHeader(Text, ColumnWidth, HorizontalAlignment.Left, ClickSort, ColType))
        ElseIf TextAlignment = 1 Then
            LV.Columns.Add(New ColHeader(Text, ColumnWidth, HorizontalAlignment.Right, ClickSort, ColType))
        ElseIf TextAlignment = 2 Then
            LV.Columns.Add(New ColHeader(Text, ColumnWidth, HorizontalAlignment.Center, ClickSort, ColType))
        End If

    End Sub

    ''' <summary>
    ''' Adds one row from the given cells: the first becomes the item text, the next ones subitems
    ''' up to the column count, and any extra cells are dropped.
    ''' </summary>
    Public Sub AddRow(ByVal ParamArray Celle() As String)
        Dim i As Integer = 0

        ' At least one cell is needed, so a call without cells adds no row.
        If UBound(Celle) >= 0 Then
            With LV.Items.Add(New ListViewItem(Celle(0)))
                For i = 1 To LV.Columns.Count - 1
                    If i <= UBound(Celle) Then
                        .SubItems.Add(Celle(i))
                    End If
                Next
            End With
        End If

        ' True unless both colors are white, so with White and LightGray every row is repainted,
        ' while with White and White nothing is.
        If Color1 <> Color2 Or Not (Color1 = Color.White And Color2 = Color.White) Then
            ZeileEinfarben(Color1, Color2)
        End If

    End Sub


    ''' <summary>
    ''' Returns the check state of the row at RowNumber.
    ''' </summary>
    Public Function CheckedRow(ByVal RowNumber As Integer) As Boolean

        Return LV.Items(RowNumber).Checked

    End Function

    ''' <summary>
    ''' Indexes outside the item range do nothing. Otherwise selecteditem moves to the row before
    ''' the removed one, so removing row 3 gives 2 and removing row 0 gives 0, and the colors are
    ''' redone so the alternation stays unbroken.
    ''' </summary>
    Public Sub RemoveRow(ByVal Index As Integer)

        If Index >= 0 And Index < LV.Items.Count Then
            LV.Items.RemoveAt(Index)
            If Index > 0 Then
                selecteditem = Index - 1
            Else
                selecteditem = 0
            End If

            ZeileEinfarben(Color1, Color2)
        End If
    End Sub

    Public Sub Clear()

        ' ListView.Clear removes columns as well as items, unlike RemoveAllRows.
        LV.Clear()
        selecteditem = 0

    End Sub
    Public Sub RemoveAllRows()

        LV.Items.Clear()
        selecteditem = 0

    End Sub

    ''' <summary>
    ''' Walks from the last row to the first, so removals do not shift rows not yet visited. With 3
    ''' rows, c takes 2, 1 and 0, and the loop ends after row 0 is checked.
    ''' </summary>
    Public Sub RemoveCheckedRows()
        Dim c As Integer = LV.Items.Count
        If c = 0 Then Exit Sub
        Do
            c = c - 1
            If LV.Items(c).Checked Then
                RemoveRow(c)
            End If
        Loop Until c = 0

    End Sub


    Public Sub ColWidthSet(ByVal ColName As String, ByVal ColWidth As Integer)
        ' The column is found by case-insensitive header text through ColNumber.
        LV.Columns.Item(ColNumber(ColName)).Width = ColWidth
    End Sub

    Public Function ColWidthget(ByVal ColName As String) As Integer
        ColWidthget = LV.Columns.Item(ColNumber(ColName)).Width
    End Function

    ''' <summary>
    ''' Returns the index of the first header whose text matches ColName ignoring case; with no
    ''' match the loop ends with i equal to Columns.Count.
    ''' </summary>
    Private Function ColNumber(ByVal ColName As String) As Integer
        Dim i As Integer = 0
        For i = 0 To LV.Columns.Count - 1
            If UCase(LV.Columns.Item(i).Text) = UCase(ColName) Then
                Exit For
            End If
        Next
        ColNumber = i
    End Function

    Public Function ColName(ByVal Index As Integer) As String
        ColName = ""
        ' An index past the last column returns an empty string.
        If Index <= LV.Columns.Count - 1 Then
            ColName = LV.Columns.Item(Index).Text
        End If
    End Function

    Public Sub Focus()
        LV.Focus()
    End Sub

    Public Function DLLVersion() As String
        ' Four-part version of the assembly that holds this class.
        Return System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString(4)

    End Function

#Region " Listview-Funktionen"

    Public Function SelectedIndicesCount() As Integer
        Dim Liste As Windows.Forms.ListView.SelectedIndexCollection = LV.SelectedIndices
        ' Count of the currently selected rows, read live from the control.
        Return Liste.Count
    End Function

    Public Function SelectedIndicesItem(ByVal Item As Integer) As Integer
        Dim Liste As Windows.Forms.ListView.SelectedIndexCollection = LV.SelectedIndices
        ' Positions outside the selected list return -1.
        If Item >= 0 And Item < Liste.Count Then
            Return Liste.Item(Item)
        End If
        Return -1
    End Function

    Public Sub CheckRow(ByVal Index As Integer)
        ' Check and uncheck calls change nothing while check boxes are off, and out-of-range
        ' indexes are ignored.
        If LV.CheckBoxes Then
            If Index >= 0 And Index < LV.Items.Count Then
                LV.Items.Item(Index).Checked = True
            End If
        End If
    End Sub
    Public Sub UnCheckRow(ByVal Index As Integer)
        If LV.CheckBoxes Then
            If Index >= 0 And Index < LV.Items.Count Then
                LV.Items.Item(Index).Checked = False
            End If
        End If
    End Sub
    Public Sub CheckAllRows()
        CheckUnCheckRow(True)
    End Sub
    Public Sub UnCheckAllRows()
        CheckUnCheckRow(False)
    End Sub

    ''' <summary>
    ''' Sets every row's check state to [check] when check boxes are on.
    ''' </summary>
    Private Sub CheckUnCheckRow(ByVal [check] As Boolean)
        If LV.CheckBoxes Then
            For i As Integer = 0 To LV.Items.Count - 1
                LV.Items.Item(i).Checked = [check]
            Next
        End If
    End Sub

    Public Sub ImageIndex(ByVal Index As Integer)
        Dim LvItem As ListViewItem = LV.Items.Item(Index)
        ' The row at Index is given the image at the same Index in the image list.
        LvItem.ImageIndex = Index
    End Sub
#End Region

    ''' <summary>
    ''' ColName holds a header name and a direction separated by a space, such as "Size ASC"; only
    ''' the exact word ASC sorts ascending, any other word descending.
    ''' </summary>
    Public Sub TableSort(ByVal ColName As String)
        Dim Sorti As Boolean
        Dim FieldName As String
        Dim ColArray As String() = ColName.Split(" "c)
        FieldName = ColArray(0)
        If ColArray(1) = "ASC" Then Sorti = True Else Sorti = False

        SortColumn(ColNumber(FieldName), Sorti)

    End Sub

    ''' <summary>
    ''' Clears the selection at the recorded selecteditem, selects Row and scrolls it into view,
    ''' then focuses the list. A negative Row selects nothing but is still stored.
    ''' </summary>
    Public Sub SelectRow(ByVal Row As Integer)
        Dim sel As Integer = Row

        If sel >= 0 Then
            If LV.Items.Count > 0 Then
                ' A row past the end selects the last one.
                If sel > LV.Items.Count - 1 Then sel = LV.Items.Count - 1
                LV.Items.Item(selecteditem).Selected = False
                LV.Items.Item(sel).Selected = True
                '// Zeile nach unten sichtbar
                LV.EnsureVisible(sel)
            End If
        End If

        ' Stored even when the list is empty.
        selecteditem = sel
        Focus()

    End Sub

    ''' <summary>
    ''' Entries whose text already exists, ignoring case, are not added again; "-" is always added,
    ''' which a menu shows as a separator line.
    ''' </summary>
    Public Sub AddContextMenu(ByVal Menue As String)
        '// Kontextmenü erstellen
        Dim ConMenu As New MenuItem
        If Not ExistContextMenu(Menue) Then
            ConMenu.Text = Menue
            ContextMenu1.MenuItems.Add(ConMenu)
            AddHandler ConMenu.Click, AddressOf CMenuClick
        End If
    End Sub

    ''' <summary>
    ''' Returns False for "-" so separators may repeat.
    ''' </summary>
    Private Function ExistContextMenu(ByVal cMenu As String) As Boolean
        '// prüfen ob ContextMenu vorhanden
        If cMenu <> "-" Then
            For I As Int16 = 0 To ContextMenu1.MenuItems.Count - 1
                If UCase(ContextMenu1.MenuItems(I).Text) = UCase(cMenu) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    Private Sub CMenuClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim cMenu As MenuItem = CType(sender, MenuItem)
        ' Stored before raising, so a ContextClick handler can read it through
        ' SelectedContextMenu.
        ContextMenuText = cMenu.Text
        RaiseEvent ContextClick(ContextMenuClick, Nothing)
    End Sub

    Public ReadOnly Property SelectedContextMenu() As String
        Get
            Return ContextMenuText
        End Get
    End Property


    Public Sub About()

        ' Shows the version from DLLVersion in an information message box.
        MsgBox("Version: " & DLLVersion() & vbCr & "(Professional-Version)" & vbCr & vbCr _
                    & "Control für Basic4ppc" & vbCr & "(www.basic4ppc.com)" & vbCr & vbCr _
                    & "Copyright © Velviro 2007-2008" & vbCr & "info@mail.example" _
                    , MsgBoxStyle.Information, "ListView")

    End Sub

#Region " Sortieren "

    ''' <summary>
    ''' Sorts rows by one column in the given direction. Each row is wrapped with the column index,
    ''' the wrappers are sorted, and the items are cleared and re-added in that order.
    ''' </summary>
    Public Sub SortColumn(ByVal Column As Integer, ByVal Ascending As Boolean)

        Dim header As ColHeader
        Try
            ' A column index out of range, or a column not created as a ColHeader, fails here and
            ' ends the method without sorting.
            header = LV.Columns(Column)
            ' The direction is stored on the header as well as passed to the comparer.
            header.ascending = Ascending
        Catch e As Exception
            Exit Sub
        End Try

        Dim i As Integer
        Dim n As Integer = LV.Items.Count
        Dim arr As ArrayList

        CursorBusy(True)
        LV.BeginUpdate()

        ' Create array list wrappers for sorting
        arr = New ArrayList()
        For i = 0 To n - 1
            arr.Add(New SortWrapper(LV.Items(i), Column))
        Next

        ' Sort using an IComparer. A cell that does not parse ends the update and resets the
        ' cursor before the failure is passed on.
        Try
            ' ArrayList.Sort is not stable, so rows with equal keys may change their relative
            ' order.
            arr.Sort(0, arr.Count, New SortWrapper.SortComparer(header.ascending, header.ColType))
        Catch
            LV.EndUpdate()
            CursorBusy(False)
            Throw
        End Try

        ' Re-order the list items by first removing them all from
        ' the listview, then re-adding them in sorted order
        LV.Items.Clear()
        ' The same ListViewItem objects are re-added, so their subitems, check states and colors
        ' travel with them.
        For i = 0 To n - 1
            LV.Items.Add(CType(arr(i), SortWrapper).sortItem)
        Next

        LV.EndUpdate()

        ' Same rule as in AddRow: no recolor while both colors are white.
        If Color1 <> Color2 Or Not (Color1 = Color.White And Color2 = Color.White) Then
            ZeileEinfarben(Color1, Color2)
        End If
        CursorBusy(False)

        If selecteditem < 0 Then selecteditem = 0

    End Sub

    ''' <summary>
    ''' Raises ColumnClick only for headers marked sortable and records the column first; sorting is
    ''' left to the event's handlers, which can read SelectedColumn.
    ''' </summary>
    Private Sub LV_ColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs) _
        Handles LV.ColumnClick

        Dim header As ColHeader = LV.Columns(e.Column)
        If header.Sortierbar Then
            ColumnClicked = e.Column
            RaiseEvent ColumnClick(eventColumnClick, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Shows the wait cursor while loading or sorting, and the default cursor afterwards.
    ''' </summary>
    Private Sub CursorBusy(ByVal Start As Boolean)
        If Start Then
            Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Else
            Windows.Forms.Cursor.Current = Cursors.Default
        End If
    End Sub

    ''' <summary>
    ''' UseColor starts False, so rows 0, 2, 4 get Farbe2 and rows 1, 3, 5 get Farbe1.
    ''' </summary>
    Private Sub ZeileEinfarben(ByVal Farbe1 As Color _
                               , ByVal Farbe2 As Color)
        Dim LvItem As ListViewItem
        Dim UseColor As Boolean
        '// kleine Hilfsfunktion: Zeilen einfärben
        For Each LvItem In LV.Items
            If UseColor Then
                LvItem.BackColor = Farbe1
                UseColor = False
            Else
                LvItem.BackColor = Farbe2
                UseColor = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Column header that carries the sort direction, the column type used by the comparer, and the
    ''' Sortierbar flag read by LV_ColumnClick.
    ''' </summary>
    Class ColHeader : Inherits ColumnHeader
        '// Klasse zum Sortieren des Listviews
        Public ascending As Boolean
        Public ColType As Integer
        Public Sortierbar As Boolean
        Public Sub New(ByVal text As String, ByVal width As Integer, ByVal align As HorizontalAlignment _
                       , ByVal Sortierbar As Boolean, ByVal Columntype As Integer)
            Me.Text = text
            Me.Width = width
            Me.TextAlign = align
            Me.ascending = Sortierbar
            Me.Sortierbar = Sortierbar
            ColType = Columntype
        End Sub
    End Class

    ''' <summary>
    ''' Pairs a ListViewItem with the column index to sort on, so the comparer can read that cell's
    ''' text.
    ''' </summary>
    Class SortWrapper

        Friend sortItem As ListViewItem
        Friend sortColumn As Integer

        Public Sub New(ByVal Item As ListViewItem, ByVal iColumn As Integer)
            sortItem = Item
            sortColumn = iColumn
        End Sub

        ''' <summary>
        ''' A row with fewer cells than columns reads an empty cell past its last one.
        ''' </summary>
        Private ReadOnly Property Text() As String
            Get
                Return If(sortColumn < sortItem.SubItems.Count, sortItem.SubItems(sortColumn).Text, "")
            End Get
        End Property

        ''' <summary>
        ''' Compares two SortWrappers by column type: as dates, as plain text, as file sizes with
        ''' unit letters, or otherwise as numbers, and negates the result for descending order.
        ''' </summary>
        Class SortComparer : Implements System.Collections.IComparer
            Private ascending As Boolean
            Private ColType As Integer
            Public Sub New(ByVal asc As Boolean, ByVal ColType As Integer)
                Me.ascending = asc
                Me.ColType = ColType
            End Sub

            Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                Dim Text1, Text2 As String
                Dim Zahl1, Zahl2 As Double
                Dim Val As Integer = 0
                Dim Types As New ColumnType

                Dim Sw1 As SortWrapper = CType(x, SortWrapper)
                Dim Sw2 As SortWrapper = CType(y, SortWrapper)
                Text1 = Sw1.Text
                Text2 = Sw2.Text
                ' CDate and, in the other branches, CDbl throw on text they cannot convert, which
                ' ends the sort; SortColumn then restores the cursor and passes the exception on.
                If ColType = Types.cDateTime Then
                    '// Variable in DateTime umwandeln und vergleichen
                    Return CDate(Text1).CompareTo(CDate(Text2)) * IIf(ascending = True, 1, -1)
                ElseIf ColType = Types.NText Then
                    ' String.CompareTo compares by the current culture.
                    Return Text1.CompareTo(Text2) * IIf(ascending = True, 1, -1)
                ElseIf ColType = Types.Filesize Then
                    '// erstmal die Multi. auf die Filesize
                    Dim StringText1 As String = Text1.ToUpper
                    Dim StringText2 As String = Text2.ToUpper

                    ' The last character, once the B of KB, MB or GB is dropped, is read as the
                    ' unit, scaled by powers of 1000. For example, 1.5K gives 1500 and 2MB gives
                    ' 2000000, so 900K sorts below 2M. Text without a B, K, M or G ending stays at 0.
                    If StringText1 Like "*[KMG]B" Then StringText1 = StringText1.Remove(StringText1.Length - 1)
                    If StringText2 Like "*[KMG]B" Then StringText2 = StringText2.Remove(StringText2.Length - 1)
                    Select Case Right(StringText1, 1)
                        Case "B"
                            Zahl1 = CDbl(StringText1.Replace("B", ""))
                        Case "K"
                            Zahl1 = CDbl(StringText1.Replace("K", "")) * 1000
                        Case "M"
                            Zahl1 = CDbl(StringText1.Replace("M", "")) * 1000000
                        Case "G"
                            Zahl1 = CDbl(StringText1.Replace("G", "")) * 1000000000
                    End Select

                    Select Case Right(StringText2, 1)
                        Case "B"
                            Zahl2 = CDbl(StringText2.Replace("B", ""))
                        Case "K"
                            Zahl2 = CDbl(StringText2.Replace("K", "")) * 1000
                        Case "M"
                            Zahl2 = CDbl(StringText2.Replace("M", "")) * 1000000
                        Case "G"
                            Zahl2 = CDbl(StringText2.Replace("G", "")) * 1000000000
                    End Select
                    ' Only the sign of the difference is kept, so the result is -1, 0 or 1 before
                    ' the direction is applied.
                    If Zahl1 > Zahl2 Then
                        Val = 1
                    ElseIf Zahl1 < Zahl2 Then
                        Val = -1
                    End If
                    Return Val * IIf(ascending = True, 1, -1)
                Else
                    ' Numeric comparison, so 9 sorts before 10, where a text comparison would
                    ' place 10 first.
                    Zahl1 = CDbl(Text1)
                    Zahl2 = CDbl(Text2)
                    If Zahl1 > Zahl2 Then
                        Val = 1
                    ElseIf Zahl1 < Zahl2 Then
                        Val = -1
                    End If
                    Return Val * IIf(ascending = True, 1, -1)
                End If

            End Function
        End Class

    End Class

    ''' <summary>
    ''' Only the inner ListView is disposed here.
    ''' </summary>
    Public Sub Dispose() Implements System.IDisposable.Dispose
        '// ListView entsorgen, da verkettet -> automatisch entsorgt
        If LV IsNot Nothing Then
            LV.Dispose()
        End If
    End Sub

#End Region


#Region " Listview-Eigenschaften "

    ''' <summary>
    ''' Reads the managed control's flag, and on set writes it both to the managed control and to
    ''' the native window style.
    ''' </summary>
    Public Property MultiSelect() As Boolean
        Get
            Return LV.MultiSelect
        End Get
        Set(ByVal value As Boolean)
            LV.MultiSelect = value
            Dim h As IntPtr = LV.Handle
            ' Reading Handle creates the native window if needed. The style is read, the
            ' LVS_SINGLESEL bit (&H4) is cleared for True and set for False, and the style is
            ' written back.
            Dim s As Integer = GetWindowLong(h, GWL_STYLE)
            Call SetWindowLong(h, GWL_STYLE, If(value, s And (Not LVS_SINGLESEL), s Or LVS_SINGLESEL))
        End Set
    End Property

    Public ReadOnly Property ColCount() As Integer
        Get
            Return LV.Columns.Count
        End Get
    End Property

    '// Variable Left angeben, um den linken Rand (bezogen auf seinen 
    '// Container) in Pixel festzustellen.
    Public Property Left() As Integer
        Get
            Return LV.Left
        End Get
        Set(ByVal Value As Integer)
            LV.Left = Value
        End Set
    End Property

    ' Variable Top angeben, um den oberen Rand in Pixel festzustellen 
    '(bezogen auf seinen Container).
    Public Property Top() As Integer
        Get
            Return LV.Top
        End Get
        Set(ByVal Value As Integer)
            LV.Top = Value
        End Set
    End Property

    '// Variable Width angeben, um die Breite des Objektes festzulegen. 
    Public Property Width() As Integer
        Get
            Return LV.Width
        End Get
        Set(ByVal Value As Integer)
            LV.Width = Value
        End Set
    End Property

    '// Variable Height angeben, um die Höhe des Objektes festzulegen
    Public Property Height() As Integer
        Get
            Return LV.Height
        End Get
        Set(ByVal Value As Integer)
            LV.Height = Value
        End Set
    End Property

    '// Variable Enabled angeben, um festzustellen, ob ein Objekt ausgewählt, 
    '// (aktiviert) werden kann, oder ob es gesperrt bleibt.
    Public Property Enabled() As Boolean
        Get
            Return LV.Enabled
        End Get
        Set(ByVal Value As Boolean)
            LV.Enabled = Value
        End Set
    End Property

    '// Variable Visible angeben, um festzulegen, ob das Listview sichtbar ist.
    Public Property Visible() As Boolean
        Get
            Return LV.Visible
        End Get
        Set(ByVal Value As Boolean)
            LV.Visible = Value
        End Set
    End Property

    Public Property FullRowSelect() As Boolean
        Get
            Return LV.FullRowSelect
        End Get
        Set(ByVal Value As Boolean)
            LV.FullRowSelect = Value
        End Set
    End Property

    '// Variable View angeben, um die Ansicht des Listviews zu setzen 
    '// (zur Rückgabe der Ansicht View enthält die Methode View keine Parameter)
    Public Property View() As View
        Get
            Return LV.View
        End Get
        Set(ByVal Value As View)
            '// Listview-View setzen
            LV.View = Value
            '// ohne Spaltenanzeige kein Zeilen-Farbwechsel
            If Value = View.List Or Value = View.LargeIcon Then
                ' List and LargeIcon views reset every row to white; Details and SmallIcon views
                ' get the stored alternating colors.
                ZeileEinfarben(Color.White, Color.White)
            Else
                ZeileEinfarben(Color1, Color2)
            End If
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return LV.BackColor
        End Get
        Set(ByVal setColor As Color)
            LV.BackColor = setColor
        End Set
    End Property

    Public Property FontColor() As Color
        Get
            Return LV.ForeColor
        End Get
        Set(ByVal setColor As Color)
            LV.ForeColor = setColor
        End Set
    End Property

    Public Property FontSize() As Integer
        Get
            ' The point size is rounded to a whole number by CInt.
            Return CInt(LV.Font.Size)
        End Get
        Set(ByVal Value As Integer)
            ' Sizes below 1 become 1, and the new font is always Regular, so bold or italic styles
            ' are lost.
            If Value < 1 Then Value = 1
            LV.Font = New Drawing.Font(LV.Font.Name, Value, FontStyle.Regular)
        End Set
    End Property

    Public Property CheckBoxes() As Boolean
        Get
            Return LV.CheckBoxes
        End Get
        Set(ByVal value As Boolean)
            LV.CheckBoxes = value
            ' Redraws the control so the check boxes appear or disappear at once.
            LV.Refresh()
        End Set
    End Property

    Public Property ImageListLarge() As ImageList
        Get
            Return LV.LargeImageList
        End Get
        Set(ByVal value As ImageList)
            LV.LargeImageList = value
        End Set
    End Property

    Public Property ImageListSmall() As ImageList
        Get
            Return LV.SmallImageList
        End Get
        Set(ByVal value As ImageList)
            LV.SmallImageList = value
        End Set
    End Property

    Public ReadOnly Property RowCount() As Integer
        Get
            Return LV.Items.Count
        End Get
    End Property

#End Region

#Region " Kopf- Datensatz- Daten"

    Public Function Cellget(ByVal ColName As String, ByVal RowNumber As Integer) As String
        Dim item As ListViewItem = LV.Items.Item(RowNumber)
        ' The cell is found by header name through ColNumber; the first column's name gives the
        ' item's own text.
        Return item.SubItems(ColNumber(ColName)).Text
    End Function

    Public Sub Cellset(ByVal ColName As String _
                       , ByVal RowNumber As Integer, ByVal Celle As String)
        Dim item As ListViewItem = LV.Items.Item(RowNumber)
        ' Writes the cell at the row and the named column, found the same way as in Cellget.
        item.SubItems(ColNumber(ColName)).Text = Celle
    End Sub

    Public ReadOnly Property SelectedRow() As Integer
        Get
            ' Returns the stored index, which can differ from the live selection, for example
            ' after a row is deselected.
            SelectedRow = selecteditem
        End Get
    End Property

    Public ReadOnly Property SelectedColumn() As Integer
        Get
            ' The column of the last header click that raised ColumnClick.
            SelectedColumn = ColumnClicked
        End Get
    End Property

#End Region

End Class
