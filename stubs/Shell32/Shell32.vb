' Stand-in for Windows' Shell32 COM library: only Shell.NameSpace, Folder.Items and
' Folder.CopyHere, which unpack a .zip into a folder through System.IO.Compression.
Imports System.IO
Imports System.IO.Compression

Public Class Shell
    Public Function [NameSpace](path As Object) As Folder
        Return New Folder(CStr(path))
    End Function
End Class

Public Class Folder
    Private ReadOnly folderPath As String

    Friend Sub New(path As String)
        folderPath = path
    End Sub

    Public Function Items() As FolderItems
        Return New FolderItems(folderPath)
    End Function

    ' Copies the files and subfolders of a .zip into this folder; every option overwrites,
    ' as 16 ("yes to all") does, for no one is asked here.
    Public Sub CopyHere(items As FolderItems, Optional options As Object = Nothing)
        Using zip = ZipFile.OpenRead(items.ZipPath)
            For Each entry In zip.Entries
                Dim target = Path.Combine(folderPath, entry.FullName)
                Directory.CreateDirectory(Path.GetDirectoryName(target))
                If entry.Name <> "" Then entry.ExtractToFile(target, True)
            Next
        End Using
    End Sub
End Class

Public Class FolderItems
    Friend ReadOnly ZipPath As String

    Friend Sub New(path As String)
        ZipPath = path
    End Sub
End Class
