' Supplies the host with the tool's identity, language and commands, in two classes.
' VALRETIAToolInfo gives the name, description, index, key and version number, loading localized
' texts through a shared NLS object. The host calls VALRETIATool.InitializeTool or
' InitializeToolEx first, then reads the command texts and environments, starts commands, polls
' their enabled state, and finally calls TerminateTool. The Shared fields (application, command
' object, NLS, options) are shared by every instance of VALRETIATool, so initialising or
' terminating any instance changes them for all.
Option Strict On
Option Explicit On

Imports System.Collections.ObjectModel
Imports VALRETIATool.VALRETIAToolInterfaces1
Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    ''' <summary>
    ''' Start as the built-in constants and are replaced by localized texts in SetMyLanguage, with
    ''' the constant kept when a key cannot be read.
    ''' </summary>
    Private _ToolName As String = MY_NAME
    Private _ToolDescription As String = MY_DESC
    ''' <summary>
    ''' Shared by all VALRETIAToolInfo instances and separate from VALRETIATool's own _Nls; GetNLS
    ''' returns Nothing until GetLanguage or SetLanguage has run.
    ''' </summary>
    Private Shared _Nls As VALRETIA.Framework.Text.NLS
    Private _culture As String

    Friend Shared Function GetNLS() As VALRETIA.Framework.Text.NLS
        GetNLS = _Nls
    End Function

    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        '   This code initializes the NLS object.
        If _Nls Is Nothing Then
            _Nls = New VALRETIA.Framework.Text.NLS
        End If
        ' The language file is loaded only on the first call; later calls return the cached
        ' culture without reloading.
        If _culture Is Nothing Then _culture = SetMyLanguage(MY_TOOL_DEFAULT_LANGUAGE)

        GetLanguage = _culture
    End Function

    ''' <summary>
    ''' Unlike GetLanguage, this reloads the language file on every call, even when the culture is
    ''' unchanged.
    ''' </summary>
    Public Sub SetLanguage(ByVal Language As String) Implements IPBUToolInfo.SetLanguage
        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS
        _culture = SetMyLanguage(Language)
    End Sub

    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        GetToolShortName = MY_SHORT_NAME
    End Function

    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        GetToolName = _ToolName
    End Function

    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        GetToolDescription = _ToolDescription
    End Function

    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        GetToolIndex = MY_TOOL_INDEX
    End Function

    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        GetToolKey = MY_TOOL_UID
    End Function

    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        GetToolSEVersion = MY_SE_VERSION
    End Function

    Private Function SetMyLanguage(ByVal Culture As String) As String
        Dim RC As Integer

        _Nls.LangFilePath = ""
        _Nls.AppName = MY_SHORT_NAME
        ' GetLanguageSource takes the program directory; if that folder is named "tools" in any
        ' casing it uses the parent's Languages folder, otherwise its own Languages subfolder,
        ' e.g. "...\Tools" gives "...\Languages".
        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture

        ' The result is the language NLS actually reports, which is not necessarily the requested
        ' culture.
        SetMyLanguage = _Nls.Language
        If _Nls.LastError <> "" Then
            MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, "Passmaßtabelle")
            ' A retry with de-DE only happens when another culture was requested; a failed de-DE
            ' load keeps the value read above.
            If Culture <> "de-DE" Then
                _Nls.Language = "de-DE"
                If _Nls.LastError <> "" Then
                    MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, "Passmaßtabelle")
                    ' An empty result tells the caller that no language could be loaded.
                    SetMyLanguage = ""
                Else
                    SetMyLanguage = "de-DE"
                End If
            End If
        End If

        ' Any RC above zero from GetNLString keeps the built-in name, so the tool always has a
        ' non-empty name and description.
        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then
            _ToolName = MY_NAME
        End If
        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then
            _ToolDescription = MY_DESC
        End If
    End Function

    ''' <summary>
    ''' RC 1 to 3 get specific texts; any other non-zero RC shows an empty message but still sets
    ''' FoundError. FoundError is only ever set to True, never cleared.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim MyErrMsg As String = ""

        If RC <> 0 Then
            If RC = 1 Then MyErrMsg = "Key: " & Tip & " not found"
            If RC = 2 Then MyErrMsg = "Substitute error: " & Tip
            If RC = 3 Then MyErrMsg = "Value error: " & Tip
            MsgBox(MyErrMsg, MsgBoxStyle.Exclamation, MY_NAME)
            FoundError = True
        End If
    End Sub
End Class


Public Class VALRETIATool
    Implements IPBUTool

    Private _IsInitialized As Boolean = False
    Private _CommandsUnlocked As Boolean = False
    Private _HelpFile As String = ""
    ''' <summary>
    ''' One entry per command; index 0 is RefreshTable and index 1 is TableProperties, and
    ''' GetCommandCount returns this array's length, 2.
    ''' </summary>
    Private _CommandTexts(1) As String
    Private _CommandToolTips(1) As String
    Private _CommandStatusTexts(1) As String
    Private _CommandGroups(1) As String
    Private _CommandIcons(1) As String
    Private _CommandStyles(1) As Integer

    ''' <summary>
    ''' Maps an environment category id, stored in lower case, to the indices of the commands
    ''' offered in that environment.
    ''' </summary>
    Private Structure strucEnvCommands
        Friend EnvCatid As String
        Friend CommandIdxs As Collection(Of Integer)
    End Structure
    Private _Environments(1) As strucEnvCommands

    ''' <summary>
    ''' Shared, so a second instance's InitializeToolEx replaces these values and any instance's
    ''' TerminateTool clears them for all.
    ''' </summary>
    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Private Shared _MyCommands As ClsToolCommands
    Private Shared _SolidEdgeMPack As Integer
    Private Shared _Nls As VALRETIA.Framework.Text.NLS
    Private Shared _ToolOptions As MyProgramOptions
    Private _culture As String
    Private SE_Teamcenter As Object
    Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            SEApplication = _SEApplication
        End Get
    End Property

    Friend Shared ReadOnly Property SolidEdgeMPack() As Integer
        Get
            SolidEdgeMPack = _SolidEdgeMPack
        End Get
    End Property

    Friend Shared ReadOnly Property ToolNls() As VALRETIA.Framework.Text.NLS
        Get
            ToolNls = _Nls
        End Get
    End Property

    Friend Shared ReadOnly Property ToolOptions() As MyProgramOptions
        Get
            ToolOptions = _ToolOptions
        End Get
    End Property

    Friend Shared ReadOnly Property MyCommands() As ClsToolCommands
        Get
            MyCommands = _MyCommands
        End Get
    End Property

    ' Start the tool.
    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool

        ' An empty GlobalPath means no MyProgramOptions object is created here.
        InitializeTool = InitializeToolEx(Language, SEApplication, "")

    End Function

    Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
        Dim ForceDisable As Boolean = False
        Dim RC As Integer

        ' A failed conversion is swallowed, leaving the shared field at its previous value, which
        ' is Nothing on a first start.
        Try
            _SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception
        End Try

        ' Without an application object no version check is possible, so commands stay unlocked.
        If _SEApplication Is Nothing Then
            _CommandsUnlocked = True
        Else
            'Check version - make sure major version matches.
            _CommandsUnlocked = CheckSEVersion(_SEApplication, MY_SE_VERSION)
        End If

        ' Created only once; later initialisations reuse the shared NLS object.
        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS
        'Initialize NLS and get text for these commands
        If Language = "" Then
            _culture = MY_TOOL_DEFAULT_LANGUAGE
        Else
            _culture = Language
        End If

        ' SetMyLanguage returns an empty string only when even the de-DE fallback left NLS without
        ' a language.
        If SetMyLanguage(_culture) = "" Then
            ' set falg, not to change ForceDisable when an error occurs in the following code
            ForceDisable = True
        End If

        ' Options, including the global preferences file check, exist only when the host passes a
        ' global path.
        If GlobalPath <> "" Then
            _ToolOptions = New MyProgramOptions(GlobalPath)

            If _ToolOptions.HasGlobalPrefs = False Then
                MsgBox(_Nls.GetNLString("MessageText.NoPreferenceFile", RC, _ToolOptions.GlobalPath & "\ClsTab.xml"), _
                        MsgBoxStyle.Exclamation, MY_SHORT_NAME)
            End If
        End If

        ' Each key read below sets RC; any non-zero RC shows a message and sets ForceDisable, so
        ' one missing key, e.g. Cmd2.CmdIcon, makes InitializeToolEx return False.
        _CommandTexts(0) = _Nls.GetNLString("Cmd1.CmdText", RC)
        ShowLangFileError(RC, "Cmd1.CmdText", ForceDisable)

        _CommandToolTips(0) = _Nls.GetNLString("Cmd1.CmdToolTip", RC)
        ShowLangFileError(RC, "Cmd1.CmdToolTip", ForceDisable)

        _CommandStatusTexts(0) = _Nls.GetNLString("Cmd1.CmdStatusText", RC)
        ShowLangFileError(RC, "Cmd1.CmdStatusText", ForceDisable)

        _CommandGroups(0) = _Nls.GetNLString("Cmd1.CmdGroup", RC)
        ShowLangFileError(RC, "Cmd1.CmdGroup", ForceDisable)

        _CommandIcons(0) = _Nls.GetNLString("Cmd1.CmdIcon", RC)
        ShowLangFileError(RC, "Cmd1.CmdIcon", ForceDisable)

        ' The style is read as an integer, unlike the other command values.
        _CommandStyles(0) = _Nls.GetNLInt("Cmd1.CmdStyle", RC)
        ShowLangFileError(RC, "Cmd1.CmdStyle", ForceDisable)

        _CommandTexts(1) = _Nls.GetNLString("Cmd2.CmdText", RC)
        ShowLangFileError(RC, "Cmd2.CmdText", ForceDisable)

        _CommandToolTips(1) = _Nls.GetNLString("Cmd2.CmdToolTip", RC)
        ShowLangFileError(RC, "Cmd2.CmdToolTip", ForceDisable)

        _CommandStatusTexts(1) = _Nls.GetNLString("Cmd2.CmdStatusText", RC)
        ShowLangFileError(RC, "Cmd2.CmdStatusText", ForceDisable)

        _CommandGroups(1) = _Nls.GetNLString("Cmd2.CmdGroup", RC)
        ShowLangFileError(RC, "Cmd2.CmdGroup", ForceDisable)

        _CommandIcons(1) = _Nls.GetNLString("Cmd2.CmdIcon", RC)
        ShowLangFileError(RC, "Cmd2.CmdIcon", ForceDisable)

        _CommandStyles(1) = _Nls.GetNLInt("Cmd2.CmdStyle", RC)
        ShowLangFileError(RC, "Cmd2.CmdStyle", ForceDisable)

        ' Discards any earlier environments; this single environment offers both commands, and its
        ' id is lower-cased so GetEnvironmentCommands can match without regard to case.
        ReDim _Environments(0)
        _Environments(0).EnvCatid = "{08244193-B78D-11d2-9216-00C04F79BE98}".ToLower
        _Environments(0).CommandIdxs = New Collection(Of Integer) From {0, 1}

        ' Locked commands leave _MyCommands unset here; StartCommand then does nothing because it
        ' checks _CommandsUnlocked first.
        If _CommandsUnlocked Then
            _MyCommands = New ClsToolCommands()
        End If

        If _MyCommands IsNot Nothing Then
            MyCommands.HelpFile = _HelpFile
        End If

        ' True only when the version check passed and every language key was read, e.g. version ok
        ' plus one bad key gives False.
        _IsInitialized = Not ForceDisable And _CommandsUnlocked
        Return _IsInitialized

    End Function

    ' Stop the tool.
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
        ' User option changes are saved before the shared state is dropped.
        If _ToolOptions IsNot Nothing Then
            _ToolOptions.SaveMyUserChanges()
        End If

        ' With the arrays cleared, GetCommandCount returns 0 until the tool is initialised again.
        _CommandTexts = Nothing
        _CommandToolTips = Nothing
        _CommandStatusTexts = Nothing
        _CommandGroups = Nothing
        _CommandIcons = Nothing
        _CommandStyles = Nothing
        Dim arrayIndex As Integer
        For arrayIndex = 0 To _Environments.Length - 1 'Nothing
            _Environments(arrayIndex).CommandIdxs = Nothing
        Next
        _Environments = Nothing

        ' This is the shared field, so NLS texts are gone for every instance.
        _Nls = Nothing ' need to dereference string table

        _SEApplication = Nothing
        _MyCommands = Nothing

        _IsInitialized = False
        Return True

    End Function

    ' Get commands.
    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        ' Zero both before the arrays exist and after TerminateTool.
        If _CommandTexts Is Nothing Then
            GetCommandCount = 0
        Else
            GetCommandCount = _CommandTexts.Length
        End If
    End Function

    Public Function GetCommandText(ByVal i As Short) As String Implements IPBUTool.GetCommandText
        ' The host must pass an index from 0 to GetCommandCount() - 1; no range check is made here
        ' or in the other command getters.
        GetCommandText = _CommandTexts(CInt(i))
    End Function

    Public Function GetCommandDescription(ByVal i As Short) As String Implements IPBUTool.GetCommandDescription
        GetCommandDescription = _CommandToolTips(CInt(i))
    End Function

    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements IPBUTool.GetCommandStatusBar
        GetCommandStatusBar = _CommandStatusTexts(CInt(i))
    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements IPBUTool.GetCommandGroup
        GetCommandGroup = _CommandGroups(CInt(i))
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements IPBUTool.GetCommandIconFile
        GetCommandIconFile = _CommandIcons(CInt(i))
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements IPBUTool.GetCommandStyle
        GetCommandStyle = _CommandStyles(i)
    End Function

    ' Help ( context sensitive & tool help )
    Public Function GetHelpContext(ByVal i As Short) As Integer Implements IPBUTool.GetHelpContext
        'Set the following help dwContext to the Index of the appropriate .htm topic
        '   between <OBJECT> and </OBJECT> in the .hhc file.
        GetHelpContext = i + 1
    End Function
    Public Function GetHelpFile(ByVal i As Short) As String Implements IPBUTool.GetHelpFile
        GetHelpFile = _HelpFile
    End Function
    Public Sub SetHelpFile(ByVal HelpFile As String) Implements IPBUTool.SetHelpFile
        _HelpFile = HelpFile
        ' Before initialisation only the field is stored; StartCommand copies it into the command
        ' object later.
        If _IsInitialized Then
            _MyCommands.HelpFile = _HelpFile
        End If
    End Sub

    ' Execute a Command.
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
        ' Locked commands are silently ignored.
        If _CommandsUnlocked = True Then

            If CmdIndex >= MY_TOOL_COMMAND_COUNT Then
                ' no valid command index, might be possible by paramter change or corrupted registry
                Return
            End If

            If SEDocument Is Nothing Then
                MsgBox("Keine Referenz auf SE Dokument")
            Else
                ' Recreated lazily, e.g. after TerminateTool cleared it; every start then pushes
                ' the current shared application, NLS, options and help file into it.
                If _MyCommands Is Nothing Then _MyCommands = New ClsToolCommands
                _MyCommands.SEApplication = _SEApplication
                _MyCommands.NLS = _Nls
                _MyCommands.Options = _ToolOptions
                _MyCommands.HelpFile = _HelpFile
                _MyCommands.StartCommand(CmdIndex)
            End If
        End If

    End Sub

    ' Get enabled/disabled state (gray out command icon).
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand
        Dim CommandActivationCode As Integer

        If _CommandsUnlocked Then
            'return value; -1  Not checked , not disabled
            '              0  disabled
            '              1  enabled
            CommandActivationCode = 1
            ' When commands are unlocked, InitializeToolEx has created _MyCommands; a TerminateTool
            ' of any instance clears it again.
            If _MyCommands IsNot Nothing AndAlso _MyCommands.TestActivation = True Then
                ' GetActivation is consulted only when TestActivation is set, which
                ' InitCommandList does; otherwise every command shows as enabled.
                CommandActivationCode = _MyCommands.GetActivation(i, _SEApplication)
            End If

            GetUpdatedUICommand = CommandActivationCode
        Else
            GetUpdatedUICommand = 0 'Disable command.
        End If

    End Function

    ''' <summary>
    ''' Returns Nothing for an environment id not registered in InitializeToolEx.
    ''' </summary>
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        GetEnvironmentCommands = Nothing

        Dim arrayIndex As Integer
        For arrayIndex = 0 To _Environments.Length - 1 'Nothing
            If EnvCatid.ToLower = _Environments(arrayIndex).EnvCatid Then
                GetEnvironmentCommands = _Environments(arrayIndex).CommandIdxs
                Exit For
            End If
        Next

    End Function
    ' ------------------- Private Helper functions ----------------

    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
        Dim MajorVersion As String
        Dim StrVersions() As String
        Dim retVal As Boolean = Nothing
        If TestVersion <> 0 Then
            If Application Is Nothing Then
                CheckSEVersion = False
            Else
                MajorVersion = Application.Version

                'here we get the string defining the version
                '   for example: "V113.13.8.9"
                'the next parts are: build build minor
                '   "V113.13.8.9"
                '   Major Version 13
                '   Service Pack 8
                '   Minor version (internal name) .9

                StrVersions = MajorVersion.Split(CChar("."))

                retVal = CInt(StrVersions(0)) = TestVersion
            End If
        Else
            retVal = True
        End If
        Return retVal
    End Function

    ' Sets language to specified culture.
    Private Function SetMyLanguage(ByVal Culture As String) As String
        _Nls.LangFilePath = ""
        _Nls.AppName = MY_SHORT_NAME

        ' Same folder lookup as VALRETIAToolInfo, relative to the program directory.
        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture

        ' Any error falls back to de-DE without a message, unlike VALRETIAToolInfo. The return
        ' value is whatever language NLS ends up with.
        If _Nls.LastError <> "" Then
            _Nls.Language = "de-DE"
        End If

        SetMyLanguage = _Nls.Language
    End Function

    ''' <summary>
    ''' Same mapping as in VALRETIAToolInfo, but the message box uses the short name as its caption.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, _
                                    ByVal Tip As String, _
                                    ByRef FoundError As Boolean)

        Dim MyErrMsg As String = ""

        If RC <> 0 Then
            If (RC = 1) Then MyErrMsg = "Key: " & Tip & " not found"
            If (RC = 2) Then MyErrMsg = "Substitute error: " & Tip
            If (RC = 3) Then MyErrMsg = "Value error: " & Tip
            MsgBox(MyErrMsg, MsgBoxStyle.Exclamation, MY_SHORT_NAME)

            FoundError = True
        End If

    End Sub

End Class
