' Stand-in for two members of Mono's Visual Basic runtime: My.Computer.FileSystem.RenameFile
' and My.Computer.FileSystem.DeleteFile. Under Mono 6.8 both fail on Windows paths such as
' C:\VeltaTia\Conector\Saida\x.tmp (IndexOutOfRangeException in FileSystem.GetLongPath).
' This partial My.MyComputer shadows FileSystem with a class offering just those two members
' (the program uses no other), doing what the runtime does for a plain file and taking "\" as
' a separator. The paths themselves reach the disk through the Windows host stand-in
' (stubs/win32/winhost.c, preloaded).
Namespace My

    Partial Friend Class MyComputer

        Private Shared ReadOnly _fileSystem As New FileSystemStandIn()

        Public Shadows ReadOnly Property FileSystem As FileSystemStandIn
            Get
                Return _fileSystem
            End Get
        End Property

        Friend NotInheritable Class FileSystemStandIn

            ''' <summary>Renames a file in its own folder. newName is a name only, without a path.</summary>
            Public Sub RenameFile(file As String, newName As String)
                If String.IsNullOrEmpty(newName) Then Throw New ArgumentNullException("newName")
                If newName.IndexOfAny({"\"c, "/"c, ":"c}) >= 0 Then
                    Throw New ArgumentException("Argument 'newName' must be a name, and not a relative or absolute path: '" & newName & "'.", "newName")
                End If
                CheckFile(file)
                Dim target As String = file.Substring(0, file.LastIndexOfAny({"\"c, "/"c}) + 1) & newName
                If IO.File.Exists(target) OrElse IO.Directory.Exists(target) Then
                    Throw New IO.IOException("Could not complete operation since a file already exists in this path '" & target & "'.")
                End If
                IO.File.Move(file, target)
            End Sub

            ''' <summary>Deletes a file.</summary>
            Public Sub DeleteFile(file As String)
                CheckFile(file)
                IO.File.Delete(file)
            End Sub

            Private Shared Sub CheckFile(file As String)
                If String.IsNullOrEmpty(file) Then Throw New ArgumentNullException("file")
                If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Could not find file '" & file & "'.", file)
            End Sub

        End Class

    End Class

End Namespace
