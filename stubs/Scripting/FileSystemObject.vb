' Replacement for the Scripting Runtime's FileSystemObject, which DraneNor makes with
' CreateObject("Scripting.FileSystemObject"). It works on the real file system and holds only
' what DraneNor calls: GetFolder (a folder's path, files and subfolders, in name order),
' DeleteFile and CopyFile. A "\" in a path is a separator.
Imports System.IO
Imports System.Runtime.InteropServices

<ProgId("Scripting.FileSystemObject")>
Public Class FileSystemObject
    Friend Shared Function FilePath(ByVal name As String) As String
        Return name.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    Public Function GetFolder(ByVal FolderPath As String) As Folder
        Dim info As New DirectoryInfo(FilePath(FolderPath))
        If Not info.Exists Then Throw New DirectoryNotFoundException(FolderPath)
        Return New Folder(info)
    End Function

    ''' <summary>Without a force argument, a read-only file is refused, as the Scripting Runtime refuses it.</summary>
    Public Sub DeleteFile(ByVal FileSpec As String)
        If IO.File.GetAttributes(FilePath(FileSpec)).HasFlag(FileAttributes.ReadOnly) Then Throw New UnauthorizedAccessException(FileSpec)
        IO.File.Delete(FilePath(FileSpec))
    End Sub

    Public Sub CopyFile(ByVal Source As String, ByVal Destination As String)
        IO.File.Copy(FilePath(Source), FilePath(Destination), True)
    End Sub
End Class

Public Class Folder
    Private ReadOnly info As DirectoryInfo

    Friend Sub New(ByVal info As DirectoryInfo)
        Me.info = info
    End Sub

    Public ReadOnly Property Path As String
        Get
            Return info.FullName.TrimEnd(IO.Path.DirectorySeparatorChar)
        End Get
    End Property

    Public ReadOnly Property Files As List(Of File)
        Get
            Return info.GetFiles().OrderBy(Function(f) f.Name, StringComparer.OrdinalIgnoreCase).
                Select(Function(f) New File(f.Name)).ToList()
        End Get
    End Property

    Public ReadOnly Property SubFolders As List(Of Folder)
        Get
            Return info.GetDirectories().OrderBy(Function(d) d.Name, StringComparer.OrdinalIgnoreCase).
                Select(Function(d) New Folder(d)).ToList()
        End Get
    End Property
End Class

Public Class File
    Public ReadOnly Property Name As String

    Friend Sub New(ByVal name As String)
        Me.Name = name
    End Sub
End Class
