' Stand-in for Kill of Mono's Visual Basic runtime (Microsoft.VisualBasic.FileSystem.Kill),
' which under Mono 6.8 finds nothing for Windows paths such as C:\VeltaTia\x.pdf
' ("No files found matching"). A module in the root namespace is found before the imported
' Microsoft.VisualBasic, so the program's Kill calls come here. Like the runtime it deletes the
' files matching PathName, with the wildcards * and ? in the file-name part, and raises
' FileNotFoundException when none matches; "\" counts as a separator and names match without
' regard to case, as on Windows. Paths reach the disk through the Windows host stand-in
' (stubs/win32/winhost.c, preloaded).
Imports System.IO
Imports System.Text.RegularExpressions

Friend Module KillStandIn

    Public Sub Kill(PathName As String)
        If String.IsNullOrEmpty(PathName) Then Throw New ArgumentException("Argument 'PathName' is not a valid value.", "PathName")
        Dim cut As Integer = PathName.LastIndexOfAny({"\"c, "/"c}) + 1
        Dim folder As String = PathName.Substring(0, cut)
        Dim pattern As String = PathName.Substring(cut)
        If pattern = "*.*" Then pattern = "*"
        Dim match As New Regex("^" & Regex.Escape(pattern).Replace("\*", ".*").Replace("\?", ".") & "$", RegexOptions.IgnoreCase)

        Dim found As Boolean = False
        For Each entry As String In Directory.GetFiles(If(folder = "", ".", folder))
            Dim name As String = entry.Substring(entry.LastIndexOfAny({"\"c, "/"c}) + 1)
            If match.IsMatch(name) Then
                File.Delete(folder & name)
                found = True
            End If
        Next
        If Not found Then Throw New FileNotFoundException("No files found matching '" & PathName & "'.", PathName)
    End Sub

End Module
