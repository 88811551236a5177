' Offers file and folder helpers over System.IO: queries for name, extension, size, time and
' attributes, plus copy, move and delete calls that turn any exception into a False result.
' DirCopy calls itself for each subfolder. DirLength resets a size field, and then Rekursiv walks
' the tree and adds every file length to that field, so the total is read back right after the
' walk.
Imports System.IO

Public Class fgSystemIo

    ''' <summary>
    ''' These values are the System.IO.FileAttributes flag numbers, so they can be added together
    ''' and passed to SetAttribut, or compared with the result of GetAttribut.
    ''' </summary>
    Public cReadonly As Integer = 1
    Public cSystem As Integer = 4
    Public cNormal As Integer = 128
    Public cDirectory As Integer = 16
    Public cHidden As Integer = 2
    Public cArchive As Integer = 32
    Public cRom As Integer = 64
    Private cDirLength As Long
    Public Sub New()
        MyBase.New()
    End Sub

    'SupportMethods ----------------------------------------------------------
    Public Function FileName(ByVal FullName As String) As String
        ' Takes the text after the last backslash. Example: in "C:\a\b.txt" the backslash is at 4,
        ' so 5 characters from position 5 give "b.txt". With no backslash, the whole string comes
        ' back.
        Return FullName.Substring(FullName.LastIndexOf("\") + 1, FullName.Length - 1 - FullName.LastIndexOf("\"))
    End Function

    Public Function GetLastWriteTime(ByVal FullName As String) As String
        ' The time is turned into text in the current culture's format.
        Return System.IO.Directory.GetLastWriteTime(FullName).ToString
    End Function

    Public Function FileLength(ByVal FullName As String) As String
        Dim oFile As New FileInfo(FullName)
        If oFile.Exists = False Then Return "0"
        ' The Long length becomes text through implicit conversion.
        Return oFile.Length
    End Function
    Public Function GetExtension(ByVal FullName As String) As String
        Dim strExt As String = System.IO.Path.GetExtension(FullName)
        ' Example: "C:\a\b.txt" gives ".txt", which is returned as "txt".
        Return strExt.Replace(".", "")

    End Function

    Public Sub SetAttribut(ByVal FullName As String, ByVal Attribut As Integer)
        'Define Files Attributes
        Dim oFile As New FileInfo(FullName)
        ' The Integer is converted implicitly to FileAttributes.
        oFile.Attributes = Attribut
    End Sub

    Public Function GetAttribut(ByVal FullName As String) As Integer
        'get files attributes
        Dim oFile As New FileInfo(FullName)
        ' As an Integer this literal is -1, so a value with every bit set is reported as 0.
        If oFile.Attributes = &HFFFFFFFF Then
            Return 0
        Else
            Return oFile.Attributes
        End If
    End Function
    'SupportMethods ----------------------------------------------------------

    Public Function FileCopy(ByVal sourceFile As String, ByVal destFile As String) As Boolean
        Try
            ' True lets an existing destination be overwritten.
            System.IO.File.Copy(sourceFile, destFile, True)
            Return True
        Catch ex As System.Exception
            Return False
        End Try

    End Function

    Public Function DirCopy(ByVal sourcePath As String, ByVal destPath As String, Optional ByVal bSubFolder As Boolean = True, Optional ByVal bOverWrite As Boolean = True) As Boolean
        Dim strFileName As String, strFolderName As String
        Dim astrFiles() As String, astrFolders() As String
        Dim i As Integer
        Try
            If System.IO.Directory.Exists(destPath) = False Then
                System.IO.Directory.CreateDirectory(destPath)
            End If
            astrFiles = System.IO.Directory.GetFiles(sourcePath)
            For i = 0 To astrFiles.Length - 1
                strFileName = System.IO.Path.GetFileName(astrFiles(i))
                ' With bOverWrite False, an existing destination file is kept and only new files
                ' are copied.
                If bOverWrite = True Or System.IO.File.Exists(destPath & "\" & strFileName) = False Then
                    System.IO.File.Copy(astrFiles(i), destPath & "\" & strFileName, True)
                End If
            Next i
            If bSubFolder = True Then
                astrFolders = System.IO.Directory.GetDirectories(sourcePath)
                For i = 0 To astrFolders.Length - 1
                    ' A subfolder equal to the destination is skipped, so copying a folder into
                    ' one of its own subfolders does not copy the copy again.
                    If astrFolders(i) <> destPath Then
                        strFolderName = System.IO.Path.GetFileName(astrFolders(i))
                        ' Deeper levels always include subfolders. A failure there fails the copy.
                        If Not DirCopy(astrFolders(i), destPath & "\" & strFolderName, True, bOverWrite) Then Return False
                    End If
                Next i
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function FileMove(ByVal sourceFile As String, ByVal destFile As String) As Boolean
        Try
            System.IO.File.Move(sourceFile, destFile)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function DirMove(ByVal sourceFolder As String, ByVal destFolder As String) As Boolean
        Try
            System.IO.Directory.Move(sourceFolder, destFolder)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Function DirDel(ByVal FullName As String, ByVal bSubFolder As Boolean) As Boolean
        Try
            ' bSubFolder is the recursive flag. Without it, a non-empty folder fails to delete and
            ' False is returned.
            System.IO.Directory.Delete(FullName, bSubFolder)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function FileDel(ByVal FullName As String, ByVal bSubFolder As Boolean) As Boolean
        Try
            System.IO.File.Delete(FullName)
            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' The total is a Long, so folders above 2 GB are measured too.
    ''' </summary>
    Public Function DirLength(ByVal FullName As String, ByVal bSubFolder As Boolean) As Long
        Dim oDir As New System.IO.DirectoryInfo(FullName)
        cDirLength = 0
        ' There is no error handling here, so a missing or unreadable folder throws to the caller.
        Rekursiv(oDir, bSubFolder)
        Return cDirLength
    End Function

    Private Sub Rekursiv(ByVal oDir As System.IO.DirectoryInfo, ByVal bSubFolder As Boolean)
        Dim oFile As System.IO.FileInfo
        Dim oSubDir As System.IO.DirectoryInfo
        For Each oFile In oDir.GetFiles
            With oFile
                cDirLength += .Length()
            End With
        Next
        If bSubFolder = True Then
            For Each oSubDir In oDir.GetDirectories
                Rekursiv(oSubDir, bSubFolder)
            Next
        End If
    End Sub

End Class
