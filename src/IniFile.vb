' Wraps the Windows ANSI private-profile functions so callers can read and write key values in one
' INI file. The file path is set at construction and can be changed later through Path. Every call
' passes that path to kernel32, so no file handle or cached contents are kept between calls.
Imports System
Imports System.Runtime.InteropServices
Imports System.Text
Public Class IniFile
    Private _Path As String
    Public Property Path() As String
        Get
            Return _Path
        End Get
        Set(value As String)
            _Path = value
        End Set
    End Property
    Public Sub New(ByVal IniPath As String)
        _Path = IniPath
    End Sub
    Private Declare Function GetPrivateProfileString Lib "kernel32.dll" Alias _
        "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal _
        lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As _
        StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Function ReadValue(ByVal section As String, ByVal key As String) As String
        ' The buffer holds at most 255 characters including the terminator, so longer values come
        ' back cut short, and a missing section or key yields the empty default.
        Dim sValue As StringBuilder = New StringBuilder(255)
        GetPrivateProfileString(section, key, "", sValue, 255, Path)
        Return sValue.ToString
    End Function
    Private Declare Function WritePrivateProfileString Lib "kernel32.dll" Alias _
        "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As _
        String, ByVal lpString As String, ByVal lpFileName As String) As Integer
    Public Sub WriteValue(ByVal section As String, ByVal key As String, ByVal value As String)
        WritePrivateProfileString(section, key, value, Path)
    End Sub
End Class
