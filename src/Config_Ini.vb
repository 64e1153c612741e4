' Wraps the Windows ANSI profile API to read and write string values in one INI file, whose path
' is set at construction and used by every call.
Imports System.IO
Imports System.Text

Public Class Config_Ini

    Private Declare Ansi Function GetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer

    Private Declare Ansi Function WritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

    Property Path As String

    Sub New(ByVal IniPath As String)
        Path = IniPath
    End Sub

    Public Function ReadValue(ByVal section As String, ByVal key As String) As String
        Dim RetVal As New StringBuilder(255)
        ' Longer values come back truncated to 254 characters. A missing key, section or file
        ' yields the empty default, so callers cannot tell an absent value from an empty one.
        GetPrivateProfileString(section, key, "", RetVal, 255, Path)
        Return RetVal.ToString
    End Function

    Public Sub WriteValue(ByVal section As String, ByVal key As String, ByVal value As String)
        WritePrivateProfileString(section, key, value, Path)
    End Sub
End Class
