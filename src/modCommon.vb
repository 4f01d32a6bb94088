' Holds the plugin's settings in the shared AppInfo structure and moves them between an INI file,
' the registry and the language module. ReadSetup must run before anything reads AppInfo. It takes
' the host and company names from plugins.ini, builds RegRoot, loads the language, then repoints
' RegRoot at the plugin's own key. Last, it reads the driver, messaging and video-size values
' through GetKeyValue. SaveSetup writes the driver and the per-driver sizes back under the key
' names ReadSetup reads.
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Security
Module modCommon
    ''' <summary>
    ''' GetKeyValue builds every path from this structure's RegRoot, so RegRoot must be set before
    ''' any lookup.
    ''' </summary>
    Public AppInfo As AppLicationInfo

    Public Enum conType
        ctNone = 0
        ctOneWayGamePedal = 1
        ctTwoWayGamePedal = 2
        ctOneWaySerialPedal = 3
        ctSerialCameraButtons = 4
    End Enum

    Public Structure AppLicationInfo
        Public Driver As Integer
        Public VideoWidth As Long 'max size of video grabbing
        Public VideoHeight As Long 'max size of video grabbing

        Public VIDEO32_MessageID As Long
        Public VIDEO32_ImageFile As String

        Public PosX As Long
        Public PosY As Long

        ' Message stuff
        Public PluginHWND As Long ' hwnd of calling app - us when we want to send msg
        ' to calling app, us when we want to receive messages from caller!!

        Public EndOnFirstSave As Boolean   ' maximize program after first image = TRUE

        Public Line As Long ' storing history line read last

        Public FullScreen As Long
        Public WhenPressed As Boolean
        Public ClickSoundAvailable As Boolean

        ' General Application Information
        Public CompanyName As String
        ''' <summary>
        ''' Keeps the name read from the INI, or its default, for registry paths even after
        ''' CompanyName is changed for display.
        ''' </summary>
        Public CompanyNameReg As String
        Public HostAppName As String
        Public RegRoot As String
        Public ControllerType As conType
        Public Language As String
        Public SwitchMethod As Integer
    End Structure

    ''' <summary>
    ''' Opens RegRoot\Folder under HKCU, or under HKLM when FromUser is False. A missing key or
    ''' value gives "", and any exception is shown in a message and also gives "".
    ''' </summary>
    Public Function GetKeyValue(ByVal Folder As String, ByVal Keyname As String, Optional ByVal FromUser As Boolean = True) As String

        Dim regKey As RegistryKey

        Try
            If FromUser = True Then
                regKey = Registry.CurrentUser.OpenSubKey(AppInfo.RegRoot & "\" & Folder)
            Else
                regKey = Registry.LocalMachine.OpenSubKey(AppInfo.RegRoot & "\" & Folder)
            End If

            If regKey Is Nothing Then
                GetKeyValue = ""
            Else
                ' GetValue returns an Object that is converted to String, so a DWORD value of 2
                ' comes back as "2".
                GetKeyValue = regKey.GetValue(Keyname, "")
                regKey.Close()
                regKey = Nothing

            End If
        Catch ex As Exception
            MsgBox("ERROR in GetKeyValue: " & vbCrLf & ex.Message, MsgBoxStyle.Information)
            GetKeyValue = ""
        End Try

    End Function

    Public Sub ReadSetup()

        Try
            Dim ini As IniFile
            ' The INI is looked for in the parent of the executable's folder: for
            ' C:\A\B\plugin.exe it is C:\A\plugins.ini.
            ini = New IniFile(IO.Directory.GetParent(IO.Directory.GetParent(Application.ExecutablePath).ToString).ToString & "\plugins.ini")

            AppInfo.HostAppName = ini.ReadValue("Settings", "HostApp")
            AppInfo.CompanyName = ini.ReadValue("Settings", "Company")

        Catch ex As Exception
            MsgBox("Failed to read from plugins.ini" & vbCrLf & ex.Message, MsgBoxStyle.Information)
        Finally
            ' These defaults run in Finally, whether the read failed or simply found empty values,
            ' so HostAppName and CompanyName are never empty afterwards.
            If AppInfo.HostAppName = "" Then AppInfo.HostAppName = "MelmeRa 3"
            If AppInfo.CompanyName = "" Then AppInfo.CompanyName = "Bradatec data AB"
            AppInfo.CompanyNameReg = AppInfo.CompanyName
        End Try

        Try

            If AppInfo.CompanyName = "Bradatec data AB" Then AppInfo.CompanyName = "MelmeRa AB"
            ' RegRoot first points at the host application's key so the language can be read from
            ' there, and it is repointed below before any plugin setting is read.
            AppInfo.RegRoot = "Software\" & AppInfo.CompanyNameReg & "\" & AppInfo.HostAppName

            ' Determine language
            AppInfo.Language = GetKeyValue("Preferrences", "Language", False)
            ' The machine-wide value takes precedence; the per-user value is used only when the
            ' HKLM one is empty, and English is the last default.
            If AppInfo.Language = "" Then AppInfo.Language = GetKeyValue("Preferrences", "Language", True)
            If AppInfo.Language = "" Then AppInfo.Language = "English"
            Language.InitLanguage(AppInfo.Language)

            AppInfo.RegRoot = "Software\" & AppInfo.CompanyNameReg & "\Plugins\Video Plugin\"
            Dim s As String
            s = GetKeyValue("Settings", "Driver", False)
            ' Val turns a missing or non-numeric value into 0.
            AppInfo.Driver = Val(s)

            ' Determine used method
            s = GetKeyValue("Settings", "SwitchMethod", False)
            ' Any value other than 1, including a missing one, selects method 0.
            If Val(s) = 1 Then
                AppInfo.SwitchMethod = 1
            Else
                AppInfo.SwitchMethod = 0
            End If

            AppInfo.VIDEO32_MessageID = Val(GetKeyValue("Settings", "VIDEO32_MessageID", False))
            ' A missing or zero value falls back to 30001.
            If AppInfo.VIDEO32_MessageID = 0 Then AppInfo.VIDEO32_MessageID = 30001

            ' Read from HKCU, since FromUser defaults to True.
            AppInfo.PluginHWND = Val(GetKeyValue("Settings", "MessageHWND"))
            AppInfo.VIDEO32_ImageFile = GetKeyValue("Settings", "VIDEO32_ImageFile", True)
            If AppInfo.VIDEO32_ImageFile = "" Then AppInfo.VIDEO32_ImageFile = IO.Path.GetTempPath & "Video32.bmp"

            ' Sizes are stored per driver: with Driver 2 the names are "2_VideoWidth" and
            ' "2_VideoHeight", which match what SaveSetup writes.
            s = GetKeyValue("Settings", AppInfo.Driver & "_VideoWidth", True)
            AppInfo.VideoWidth = Val(s)
            s = GetKeyValue("Settings", AppInfo.Driver & "_VideoHeight", True)
            AppInfo.VideoHeight = Val(s)
            AppInfo.FullScreen = 0

        Catch ex As Exception
            MsgBox("ERROR in ReadSetup: " & vbCrLf & ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub


    Public Sub SaveSetup()
        Dim myKey As RegistryKey

        ' Save System-wide driver setting
        Try

            ' Registry key names are case-insensitive, so "Video plugin" reaches the same key
            ' ReadSetup reads. Writing under HKLM can fail without rights; the per-user sizes are
            ' saved all the same.
            myKey = Registry.LocalMachine.OpenSubKey("Software\" & AppInfo.CompanyNameReg & "\Plugins\Video plugin\Settings", True)
            If myKey Is Nothing Then
                myKey = Registry.LocalMachine.CreateSubKey("Software\" & AppInfo.CompanyNameReg & "\Plugins\Video plugin\Settings")
            End If

            ' This matches ReadSetup, which reads Driver from HKLM and the sizes from HKCU.
            myKey.SetValue("Driver", AppInfo.Driver)
            myKey.Close()
        Catch ex As Exception
            MsgBox("ERROR in SaveSetup: " & ex.Message, MsgBoxStyle.Information)
        End Try

        Try

            myKey = Registry.CurrentUser.OpenSubKey("Software\" & AppInfo.CompanyNameReg & "\Plugins\Video plugin\Settings", True)
            If myKey Is Nothing Then
                ' CreateSubKey also creates any missing parent keys along the path.
                myKey = Registry.CurrentUser.CreateSubKey("Software\" & AppInfo.CompanyNameReg & "\Plugins\Video plugin\Settings")
            End If

            myKey.SetValue(AppInfo.Driver & "_VideoHeight", AppInfo.VideoHeight)
            myKey.SetValue(AppInfo.Driver & "_VideoWidth", AppInfo.VideoWidth)

            myKey.Close()
        Catch ex As Exception
            MsgBox("ERROR in SaveSetup: " & ex.Message, MsgBoxStyle.Information)
        End Try

    End Sub


End Module
