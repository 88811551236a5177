''' <summary>
''' Creates a ToolBar on the given form with its own image list, from which buttons pick their
''' pictures by ImageIndex. A button press raises Click with SelectedButton set to that button's
''' index.
''' </summary>
Public Class fgToolbar
    Implements IDisposable

    Public Event Click As EventHandler
    Private eventObject() As Object
    Private il As New ImageList
    Public SelectedButton As Integer
    Private WithEvents tb As ToolBar

    Public Sub New(ByVal FormName As Form)
        MyBase.new()
        tb = New ToolBar
        tb.ImageList = il
        eventObject = New Object() {Me, "Click"}
        ' The toolbar is added to the form's controls here, so it is shown once this object
        ' exists.
        FormName.Controls.Add(tb)
    End Sub

    Public Sub AddImage1(ByVal File As String)
        ' The list keeps a copy, so the file's own bitmap is disposed at once and the file is let go.
        Using bmp As New Bitmap(File)
            il.Images.Add(New Bitmap(bmp))
        End Using
    End Sub

    Public Sub AddImage2(ByVal image As System.Drawing.Image)
        il.Images.Add(image)
    End Sub

    Public Sub SetImagesSize(ByVal Width As Integer, ByVal Height As Integer)
        il.ImageSize = New System.Drawing.Size(Width, Height)
    End Sub

    Public Sub AddToolBarButton(ByVal Button As System.Windows.Forms.ToolBarButton)
        tb.Buttons.Add(Button)
    End Sub

    ''' <summary>
    ''' The toolbar and its image list il are disposed here.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not tb Is Nothing Then
            tb.Dispose()
        End If
        ' il is created together with the object, so it is disposed without a null test.
        il.Dispose()
    End Sub

    Public Overloads Sub Refresh()
        tb.Refresh()
    End Sub

    Private Sub tb_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles tb.ButtonClick
        ' This is set before the event is raised, so Click handlers can read it. The sender is the
        ' array {Me, "Click"}, and IndexOf gives -1 for a button not in the collection.
        SelectedButton = tb.Buttons.IndexOf(e.Button)
        RaiseEvent Click(eventObject, Nothing)
    End Sub

    ''' <summary>
    ''' Sets every current button to the same state. Buttons added later keep their own setting.
    ''' </summary>
    Public Sub Enabled(ByVal bEnable As Boolean)
        Dim i As Integer
        For i = 0 To tb.Buttons.Count - 1
            tb.Buttons.Item(i).Enabled = bEnable
        Next
    End Sub
End Class
