''' <summary>
''' Wraps a Windows Forms ImageList so that images and icons can be added, read, replaced and
''' removed by index, and so that one image size can be set for all of them. Every call goes
''' straight to the inner list. Value hands out that same list so it can be attached to controls,
''' and Dispose releases it.
''' </summary>
Public Class fgImageList
    Implements IDisposable
    Private WithEvents ImgList As ImageList

    Public Sub New()
        MyBase.New()
        ImgList = New ImageList
    End Sub

    Public Sub IcoAdd(ByVal Icon As System.Drawing.Icon)
        ImgList.Images.Add(Icon)
    End Sub

    Public Sub ImgAdd(ByVal Img As System.Drawing.Image)
        ImgList.Images.Add(Img)
    End Sub

    Public Overloads Sub clear()
        ImgList.Images.Clear()
    End Sub

    Public Overloads Function count() As Integer
        Return ImgList.Images.Count
    End Function

    ''' <summary>
    ''' Sets the size every stored image is drawn at. GetImagesSizeWidth and GetImagesSizeHeight
    ''' read back this same setting.
    ''' </summary>
    Public Sub SetImagesSize(ByVal Width As Integer, ByVal Height As Integer)
        ImgList.ImageSize = New System.Drawing.Size(Width, Height)
    End Sub

    Public ReadOnly Property GetImagesSizeHeight() As Integer
        Get
            Return ImgList.ImageSize.Height
        End Get
    End Property

    Public ReadOnly Property GetImagesSizeWidth() As Integer
        Get
            Return ImgList.ImageSize.Width
        End Get
    End Property

    ''' <summary>
    ''' Because this is the default property, obj(i) gives the height of image i, not the image
    ''' itself. Use Item to get the image.
    ''' </summary>
    Default Public Overloads ReadOnly Property Height(ByVal Index As Integer) As Integer
        Get
            Return ImgList.Images.Item(Index).Height
        End Get
    End Property

    Public Property Item(ByVal Index As Integer) As Image
        Get
            Return ImgList.Images.Item(Index)
        End Get
        Set(ByVal Img As Image)
            ImgList.Images.Item(Index) = Img
        End Set
    End Property

    Public Overloads Sub RemoveAt(ByVal Index As Integer)
        ImgList.Images.RemoveAt(Index)
    End Sub

    Public ReadOnly Property Value() As Windows.Forms.ImageList
        Get
            Return ImgList
        End Get
    End Property

    Public Overloads ReadOnly Property Width(ByVal Index As Integer) As Integer
        Get
            Return ImgList.Images.Item(Index).Width
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not ImgList Is Nothing Then
            ImgList.Dispose()
        End If
    End Sub
End Class
