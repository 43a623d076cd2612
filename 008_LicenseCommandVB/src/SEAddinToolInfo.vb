Imports Microsoft.Win32

''' <summary>
''' Information about one installed SE tool (plug-in), and the settings the licence programs share
''' with the tools, kept under HKEY_CURRENT_USER\Software\VALRETIA\SE Tools:
''' Language; per SE version "Version n": GlobalPath, and per tool "Version n\Tools\ShortName": Enabled.
''' </summary>
Public Class SEAddinToolInfo

    Public Enum LicenseStatus
        LicenseNotFound = 0
        LicenseOK
        LicenseInvalid
        LicenseDateFail
        LicenseNoTool
        LicenseVersionFail
    End Enum

    Public Const REG_KEY_USER_TOOLS_BASE As String = "HKEY_CURRENT_USER\Software\VALRETIA\SE Tools"

    Public Property Tool As Object
    Public Property ToolInfo As Object
    Public Property ToolInterfaceVersion As Integer
    Public Property AssName As String = ""
    Public Property VersionString As String = ""
    Public Property ToolName As String = ""
    Public Property ToolShortName As String = ""
    Public Property ToolDescription As String = ""
    Public Property ToolIndex As Integer
    Public Property ToolKey As String = ""
    Public Property ToolSEVersion As Integer
    Public Property DefaultLanguage As String = ""
    Public Property Licensed As LicenseStatus = LicenseStatus.LicenseNotFound
    Public Property Enabled As Boolean

    ''' <summary>
    ''' Language kept for the next start, else the language of the user. LangSource tells where it came from.
    ''' </summary>
    Public Shared Function GetLanguage(ByRef LangSource As String) As String
        Dim Lang As String = Registry.GetValue(REG_KEY_USER_TOOLS_BASE, "Language", "")
        If String.IsNullOrEmpty(Lang) Then
            LangSource = "CurrentUICulture"
            Return Globalization.CultureInfo.CurrentUICulture.Name
        End If
        LangSource = REG_KEY_USER_TOOLS_BASE
        Return Lang
    End Function

    Public Shared Sub SetLanguage(Language As String)
        Registry.SetValue(REG_KEY_USER_TOOLS_BASE, "Language", Language)
    End Sub

    Private Shared Function VersionKey(SEVersion As Integer) As String
        Return REG_KEY_USER_TOOLS_BASE & "\Version " & SEVersion.ToString()
    End Function

    ''' <summary>
    ''' Global preference path kept for an SE version, else DefaultPath.
    ''' KeptPath gets the kept value ("" when none), FolderExists whether the returned folder exists.
    ''' </summary>
    Public Shared Function GetGlobalPath(SEVersion As Integer, DefaultPath As String, ByRef KeptPath As String, ByRef FolderExists As Boolean) As String
        KeptPath = If(Registry.GetValue(VersionKey(SEVersion), "GlobalPath", ""), "")
        Dim Path As String = If(KeptPath = "", DefaultPath, KeptPath)
        FolderExists = IO.Directory.Exists(Path)
        Return Path
    End Function

    ''' <summary>
    ''' Keeps the global preference path for an SE version; an empty path resets it.
    ''' </summary>
    Public Shared Sub SetGlobalPath(SEVersion As Integer, Path As String)
        If String.IsNullOrEmpty(Path) Then
            Using Key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\VALRETIA\SE Tools\Version " & SEVersion.ToString(), True)
                If Key IsNot Nothing Then Key.DeleteValue("GlobalPath", False)
            End Using
        Else
            Registry.SetValue(VersionKey(SEVersion), "GlobalPath", Path)
        End If
    End Sub

    ''' <summary>
    ''' Switch of a tool; a tool for SE version 0 fits every version and is kept under the current one.
    ''' </summary>
    Public Shared Function SetEnabled(Enabled As Boolean, ToolShortName As String, ToolSEVersion As Integer, CurrentSEVersion As Integer) As Boolean
        Try
            Registry.SetValue(ToolKeyName(ToolShortName, ToolSEVersion, CurrentSEVersion), "Enabled", If(Enabled, 1, 0))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Switch of a tool as kept; a tool never switched is on.
    ''' </summary>
    Public Shared Function GetEnabled(ToolShortName As String, ToolSEVersion As Integer, CurrentSEVersion As Integer) As Boolean
        Return CInt(If(Registry.GetValue(ToolKeyName(ToolShortName, ToolSEVersion, CurrentSEVersion), "Enabled", 1), 1)) <> 0
    End Function

    Private Shared Function ToolKeyName(ToolShortName As String, ToolSEVersion As Integer, CurrentSEVersion As Integer) As String
        Return VersionKey(If(ToolSEVersion = 0, CurrentSEVersion, ToolSEVersion)) & "\Tools\" & ToolShortName
    End Function

End Class
