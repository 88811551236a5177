Imports System.IO

Public Class FgSystemIoTests
    Implements IDisposable
    Private ReadOnly io As New fgSystemIo
    ' The library takes Windows paths; MONO_IOMAP=all maps the backslashes.
    Private ReadOnly root As String = (Path.GetTempPath() & "fgio" & Guid.NewGuid().ToString("N")).Replace("/", "\")

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from this tree: a.txt holds
    ''' 5 bytes and sub\b.txt holds 3 bytes, which the size checks rely on.
    ''' </summary>
    Public Sub New()
        Directory.CreateDirectory(root & "\src\sub")
        File.WriteAllText(root & "\src\a.txt", "12345")
        File.WriteAllText(root & "\src\sub\b.txt", "123")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(root, True)
    End Sub

    <Fact>
    Public Sub FilesAreNamedMeasuredCopiedMovedAndDeleted()
        Dim a As String = root & "\src\a.txt"
        Assert.Equal("a.txt", io.FileName(a))
        Assert.Equal("txt", io.GetExtension(a))
        Assert.Equal("5", io.FileLength(a))
        ' A missing file gives "0" rather than an exception.
        Assert.Equal("0", io.FileLength(root & "\missing.txt"))

        Assert.True(io.FileCopy(a, root & "\c.txt"))
        ' A move onto an existing file returns False, so c.txt is still there for the next move.
        Assert.False(io.FileMove(root & "\c.txt", a))
        Assert.True(io.FileMove(root & "\c.txt", root & "\d.txt"))
        Assert.True(io.FileDel(root & "\d.txt", False))
        Assert.False(File.Exists(root & "\d.txt"))

        ' Attributes are bit flags: Or combines them and And isolates the read-only bit, which
        ' resetting to cNormal clears.
        io.SetAttribut(a, io.cReadonly Or io.cArchive)
        Assert.Equal(io.cReadonly, io.GetAttribut(a) And io.cReadonly)
        io.SetAttribut(a, io.cNormal)
        Assert.Equal(0, io.GetAttribut(a) And io.cReadonly)
    End Sub

    <Fact>
    Public Sub FoldersAreCopiedMeasuredMovedAndDeleted()
        ' With subfolders the total is 5 + 3 = 8; without them, only a.txt counts.
        Assert.Equal(8, io.DirLength(root & "\src", True))
        Assert.Equal(5, io.DirLength(root & "\src", False))

        Assert.True(io.DirCopy(root & "\src", root & "\flat", False))
        Assert.False(Directory.Exists(root & "\flat\sub"))
        File.WriteAllText(root & "\flat\a.txt", "kept")
        ' The third argument True adds sub, and the fourth argument False keeps the existing
        ' a.txt; the two-argument call below overwrites it.
        Assert.True(io.DirCopy(root & "\src", root & "\flat", True, False))
        Assert.Equal("kept", File.ReadAllText(root & "\flat\a.txt"))
        Assert.Equal("123", File.ReadAllText(root & "\flat\sub\b.txt"))
        Assert.True(io.DirCopy(root & "\src", root & "\flat"))
        Assert.Equal("12345", File.ReadAllText(root & "\flat\a.txt"))

        Assert.True(io.DirMove(root & "\flat", root & "\moved"))
        ' A folder that is not empty is removed only when the second argument is True.
        Assert.False(io.DirDel(root & "\moved", False))
        Assert.True(io.DirDel(root & "\moved", True))
        Assert.False(Directory.Exists(root & "\moved"))

        Directory.CreateDirectory(root & "\taken")
        ' A file named sub blocks the subfolder, so the copy reports False.
        File.WriteAllText(root & "\taken\sub", "a file where the subfolder goes")
        Assert.False(io.DirCopy(root & "\src", root & "\taken"))
        Directory.CreateDirectory(root & "\big")
        Using huge As New FileStream(root & "\big\huge.bin", FileMode.Create)
            ' SetLength makes a 3 GiB file (3,221,225,472 bytes) without writing data; that is
            ' above Integer.MaxValue, so the expected total needs 64 bits.
            huge.SetLength(3L << 30)
        End Using
        Assert.Equal(3L << 30, io.DirLength(root & "\big", False))
    End Sub
End Class
