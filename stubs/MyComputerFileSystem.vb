' Stand-in for one member of Visual Basic's run-time library that fails under Mono:
' My.Computer.FileSystem.DeleteFile(file, showUI, recycle) there deletes a directory of that name.
' Compiled into the update manager off Windows, this My.Computer.FileSystem hands the calls that the
' manager makes to the run-time library's FileIO.FileSystem, whose DeleteFile works.
Namespace My
    Partial Friend Class MyComputer
        Public Shadows ReadOnly Property FileSystem As New FileSystemStandIn
    End Class

    Friend Class FileSystemStandIn
        Public Function FileExists(file As String) As Boolean
            Return FileIO.FileSystem.FileExists(file)
        End Function

        Public Function DirectoryExists(directory As String) As Boolean
            Return FileIO.FileSystem.DirectoryExists(directory)
        End Function

        Public Function GetFileInfo(file As String) As IO.FileInfo
            Return FileIO.FileSystem.GetFileInfo(file)
        End Function

        Public Sub CreateDirectory(directory As String)
            FileIO.FileSystem.CreateDirectory(directory)
        End Sub

        Public Sub CopyDirectory(source As String, destination As String)
            FileIO.FileSystem.CopyDirectory(source, destination)
        End Sub

        Public Sub CopyFile(source As String, destination As String)
            FileIO.FileSystem.CopyFile(source, destination)
        End Sub

        Public Sub DeleteDirectory(directory As String, onDirectoryNotEmpty As FileIO.DeleteDirectoryOption)
            FileIO.FileSystem.DeleteDirectory(directory, onDirectoryNotEmpty)
        End Sub

        Public Sub DeleteFile(file As String)
            FileIO.FileSystem.DeleteFile(file)
        End Sub

        Public Sub DeleteFile(file As String, showUI As FileIO.UIOption, recycle As FileIO.RecycleOption)
            FileIO.FileSystem.DeleteFile(file, showUI, recycle)
        End Sub
    End Class
End Namespace
