Imports System.Collections.ObjectModel
Imports VALRETIATool.VALRETIAToolInterfaces

''' <summary>
''' Einstieg, den der Host aufruft: registriert, startet und aktualisiert den einen Befehl des
''' Tools (Schnittstelle Version 0 wie VALRETIAToolInfo). Anwendung und Optionen sind Shared und
''' werden von ToolCommands ohne Qualifizierung gelesen.
''' </summary>
Public Class VALRETIATool
    Implements IPBUTool

    Private _CommandsUnlocked As Boolean = False

    Private _CommandTexts(MY_TOOL_COMMAND_COUNT - 1) As String
    Private _CommandDescriptions(MY_TOOL_COMMAND_COUNT - 1) As String
    Private _CommandGroups(MY_TOOL_COMMAND_COUNT - 1) As String
    Private _CommandIcons(MY_TOOL_COMMAND_COUNT - 1) As String
    Private _CommandStyles(MY_TOOL_COMMAND_COUNT - 1) As Integer

    Private Structure strucEnvCommands
        Friend EnvCatid As String
        Friend CommandIdxs As Collection(Of Integer)
    End Structure
    Private _Environments(2) As strucEnvCommands

    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Private Shared _ToolOptions As VALRETIA.Framework.Config.ProgramOptions
    Private Shared _MyCommand As ToolCommands
    Private _Nls As VALRETIA.Framework.Text.NLS
    Private _culture As String

    Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApplication
        End Get
    End Property

    Friend Shared ReadOnly Property ToolOptions() As VALRETIA.Framework.Config.ProgramOptions
        Get
            Return _ToolOptions
        End Get
    End Property

    ''' <summary>
    ''' Ohne Anwendung bleibt die Versionsprüfung aus und die Befehle sind frei. Rückgabe False bei
    ''' einem Sprachfehler oder wenn die SE-Version nicht MY_SE_VERSION ist.
    ''' </summary>
    Public Function InitializeTool(ByVal Language As String, ByRef SEAppl As Object) As Boolean Implements IPBUTool.InitializeTool

        Dim ForceDisable As Boolean = False
        Dim RC As Integer

        Try
            _SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception
        End Try

        If _SEApplication Is Nothing Then
            _CommandsUnlocked = True
        Else
            _CommandsUnlocked = CheckSEVersion(_SEApplication, MY_SE_VERSION)
        End If

        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS
        If Language = "" Then
            _culture = MY_TOOL_DEFAULT_LANGUAGE
        Else
            _culture = Language
        End If

        If SetMyLanguage(_culture) = "" Then
            ForceDisable = True
        End If

        ' private Optionen (Formulartyp, Floating) aus der Konfigurationsdatei des Benutzers
        _ToolOptions = New VALRETIA.Framework.Config.ProgramOptions()
        InitToolOptions(_ToolOptions)

        _CommandTexts(0) = _Nls.GetNLString("Cmd1.CmdText", RC)
        VALRETIAToolInfo.ShowLangFileError(RC, "Cmd1.CmdText", ForceDisable)

        _CommandDescriptions(0) = _Nls.GetNLString("Cmd1.CmdDesc", RC)
        VALRETIAToolInfo.ShowLangFileError(RC, "Cmd1.CmdDesc", ForceDisable)

        _CommandGroups(0) = _Nls.GetNLString("Cmd1.CmdGroup", RC)
        VALRETIAToolInfo.ShowLangFileError(RC, "Cmd1.CmdGroup", ForceDisable)

        _CommandIcons(0) = _Nls.GetNLString("Cmd1.CmdIcon", RC)
        VALRETIAToolInfo.ShowLangFileError(RC, "Cmd1.CmdIcon", ForceDisable)

        _CommandStyles(0) = _Nls.GetNLInt("Cmd1.CmdStyle", RC)
        VALRETIAToolInfo.ShowLangFileError(RC, "Cmd1.CmdStyle", ForceDisable)

        ' Bemaßungen werden im Part und synchronen Part (wie CamMod) und in der Zeichnung (wie ClsTab) bearbeitet.
        ' Klein geschrieben, weil GetEnvironmentCommands klein geschrieben vergleicht.
        _Environments(0).EnvCatid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower
        _Environments(0).CommandIdxs = New Collection(Of Integer) From {0}
        _Environments(1).EnvCatid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower
        _Environments(1).CommandIdxs = New Collection(Of Integer) From {0}
        _Environments(2).EnvCatid = "{08244193-B78D-11d2-9216-00C04F79BE98}".ToLower
        _Environments(2).CommandIdxs = New Collection(Of Integer) From {0}

        Return Not ForceDisable And _CommandsUnlocked

    End Function

    ''' <summary>
    ''' Ein laufender Befehl wird beendet (sein Formular schließt), die Benutzeroptionen werden
    ''' gespeichert.
    ''' </summary>
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool

        If _MyCommand IsNot Nothing Then _MyCommand.TerminateCommand()

        If _ToolOptions IsNot Nothing Then
            _ToolOptions.SaveMyUserChanges()
        End If

        _CommandTexts = Nothing
        _CommandDescriptions = Nothing
        _CommandGroups = Nothing
        _CommandIcons = Nothing
        _CommandStyles = Nothing
        For i As Integer = 0 To _Environments.Length - 1
            _Environments(i).CommandIdxs = Nothing
        Next
        _Environments = Nothing

        _Nls = Nothing
        _SEApplication = Nothing
        _MyCommand = Nothing
        Return True

    End Function

    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        If _CommandTexts Is Nothing Then Return 0
        Return _CommandTexts.Length
    End Function

    Public Function GetCommandText(ByVal i As Short) As String Implements IPBUTool.GetCommandText
        Return _CommandTexts(i)
    End Function

    Public Function GetCommandDescription(ByVal i As Short) As String Implements IPBUTool.GetCommandDescription
        Return _CommandDescriptions(i)
    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements IPBUTool.GetCommandGroup
        Return _CommandGroups(i)
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements IPBUTool.GetCommandIconFile
        Return _CommandIcons(i)
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements IPBUTool.GetCommandStyle
        Return _CommandStyles(i)
    End Function

    ''' <summary>
    ''' Nur bei freien Befehlen und einem Index unter MY_TOOL_COMMAND_COUNT; ohne Dokument kommt
    ''' eine Meldung.
    ''' </summary>
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand

        If _CommandsUnlocked Then
            If CmdIndex >= MY_TOOL_COMMAND_COUNT Then Return

            If SEDocument Is Nothing Then
                MsgBox("Keine Referenz auf SE Dokument", MsgBoxStyle.Exclamation, MY_NAME)
                Return
            End If

            If _MyCommand Is Nothing Then _MyCommand = New ToolCommands
            _MyCommand.StartCommand(CmdIndex)
        End If

    End Sub

    ''' <summary>
    ''' Blendet das Formular bei WindowState 1 aus und holt es sonst nach vorn.
    ''' 0 = Befehl gesperrt, 1 = Befehl frei.
    ''' </summary>
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand

        If Not _CommandsUnlocked Then Return 0

        If _MyCommand IsNot Nothing And _SEApplication IsNot Nothing Then
            _MyCommand.FormToTop(_SEApplication.WindowState = 1)
        End If
        Return 1

    End Function

    ''' <summary>
    ''' Nothing für eine nicht registrierte Umgebung.
    ''' </summary>
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands

        For i As Integer = 0 To _Environments.Length - 1
            If EnvCatid.ToLower = _Environments(i).EnvCatid Then
                Return _Environments(i).CommandIdxs
            End If
        Next
        Return Nothing

    End Function

#Region "Private..."

    ''' <summary>
    ''' Nur der Teil vor dem ersten Punkt zählt: "107.0.3" ergibt 107.
    ''' </summary>
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean

        If TestVersion = 0 Then Return True
        If Application Is Nothing Then Return False

        Dim StrVersions() As String = Application.Version.Split("."c)
        Return CInt(StrVersions(0)) = TestVersion

    End Function

    ''' <summary>
    ''' Bei einem Fehler wird de-DE ohne Meldung versucht; Rückgabe ist die geladene Sprache.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        _Nls.LangFilePath = ""
        _Nls.AppName = MY_SHORT_NAME
        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture

        If _Nls.LastError <> "" Then
            _Nls.Language = "de-DE"
        End If

        Return _Nls.Language

    End Function

#End Region

End Class
