' Implements a tool interface that publishes a configurable list of macro commands to a host
' application. InitializeToolEx reads a global preferences file and a language file. It fills
' parallel per-command arrays, indexed by position in the configured command ID list, and builds a
' table mapping environment category IDs to command indices. The host then reads those arrays by
' index through the GetCommand methods, asks GetUpdatedUICommand whether an entry is enabled, and
' asks GetEnvironmentCommands which indices belong to an environment. InitializeToolEx must run
' before any query, and TerminateTool saves user preference changes and releases most of that
' data.
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Text
Imports SolidEdgeFramework_VALRETIA
Imports System.Runtime.InteropServices
Imports VALRETIA

Public Class VALRETIATool
    Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool

    ''' <summary>
    ''' Set only at the end of InitializeToolEx: true when no language key errors were found and
    ''' commands are unlocked. TerminateTool clears it again.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    ''' <summary>
    ''' True when the passed object cannot be cast to the host application type, or when the version
    ''' check passes; with test version 0 that check always passes.
    ''' </summary>
    Private _CommandsUnlocked As Boolean = False
    ''' <summary>
    ''' GetHelpFile returns this for every index; it stays empty until SetHelpFile is called.
    ''' </summary>
    Private _HelpFile As String = ""

    ''' <summary>
    ''' Shared, so all instances see the options created by the latest InitializeToolEx call with a
    ''' non-empty global path; Nothing before that.
    ''' </summary>
    Friend Shared ReadOnly Property ToolOptions As MyProgramOptions
        Get
            Return m_ToolOptions
        End Get
    End Property

#Region " Private ressource strings "
    ''' <summary>
    ''' Parallel arrays, each sized to the count of configured command IDs. One index addresses the
    ''' same command in all of them, and it is the index the host passes to the getters.
    ''' </summary>
    Private m_CommandTexts() As String
    Private m_CommandToolTips() As String
    Private m_CommandStatusTexts() As String
    Private m_CommandGroups() As String
    Private m_CommandIcons() As String
    Private m_CommandStyles() As Integer
    ''' <summary>
    ''' False for blank command IDs, for commands whose macro file does not exist, and by default
    ''' for commands that have no macro entry at their index.
    ''' </summary>
    Private m_CommandEnabled() As Boolean
#End Region

#Region " Private tool data "
    ''' <summary>
    ''' One entry per configured environment whose index list is not Nothing; GetEnvironmentCommands
    ''' searches it linearly.
    ''' </summary>
    Private m_Environments() As EnvCommand
    Private m_SEApplication As SolidEdgeFramework_VALRETIA.Application
    Private m_Nls As NLS
    Private m_culture As String
    Private Shared m_ToolOptions As MyProgramOptions
    Private SE_Teamcenter As Object
#End Region

    ''' <summary>
    ''' Delegates with an empty global path, so this overload loads the language and then always
    ''' returns False.
    ''' </summary>
    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeTool
        Return InitializeToolEx(Language, SEApplication, "")
    End Function

    ''' <summary>
    ''' Returns True only when no language errors were reported and commands are unlocked. It
    ''' returns False early for an empty global path, or when there are no preferences or no command
    ''' IDs, and in those cases the command arrays keep their previous contents.
    ''' </summary>
    Public Function InitializeToolEx(ByVal Language As String, ByRef SEAppl As Object, ByVal GlobalPath As String) As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.InitializeToolEx
        Dim RC As Integer
        Dim FehlerGefunden As Boolean = False
        Try
            ' A failed cast is swallowed and leaves m_SEApplication as it was (Nothing on a first
            ' call), which the next check treats as a non-host caller.
            m_SEApplication = CType(SEAppl, SolidEdgeFramework_VALRETIA.Application)
        Catch ex As Exception

        End Try
        ' Wenn was anderes als Solid Edge
        If m_SEApplication Is Nothing Then
            _CommandsUnlocked = True
        Else
            _CommandsUnlocked = CheckSEVersion(m_SEApplication, 0) ' Jede Version ist ok.
        End If
        ' Initialisiere das NLS
        If m_Nls Is Nothing Then m_Nls = New NLS

        ' An empty language argument falls back to de-DE.
        If Language = "" Then
            m_culture = "de-DE"
        Else
            m_culture = Language
        End If

        ' An empty language name from SetMyLanguage counts as an error, which later keeps
        ' _IsInitialized false.
        If SetMyLanguage(m_culture) = "" Then
            FehlerGefunden = True
        End If
        If GlobalPath = "" Then
            Return False
        End If
        If GlobalPath <> "" Then
            m_ToolOptions = New MyProgramOptions(GlobalPath)
            ' Missing preferences only produce a warning here; the next If then returns False
            ' because HasGlobalPrefs is false.
            If Not m_ToolOptions.HasGlobalPrefs Then
                MsgBox(m_Nls.GetNLString("MessageText.NoPreferenceFile", RC, New String() {m_ToolOptions.GlobalPath + "\MacRun.xml"}), MsgBoxStyle.Exclamation, "MacRun")
            End If
        Else
            If Not m_SEApplication Is Nothing Then Return False
        End If
        If m_ToolOptions.HasGlobalPrefs And m_ToolOptions.GlobalConfig.ListCommandID.Count > 0 Then
            Dim CommandCount As Integer = m_ToolOptions.GlobalConfig.ListCommandID.Count
            ' Each array gets indices 0 to CommandCount - 1; for example, three IDs give arrays
            ' with indices 0, 1 and 2.
            ReDim Me.m_CommandTexts(CommandCount - 1)
            ReDim Me.m_CommandToolTips(CommandCount - 1)
            ReDim Me.m_CommandStatusTexts(CommandCount - 1)
            ReDim Me.m_CommandGroups(CommandCount - 1)
            ReDim Me.m_CommandIcons(CommandCount - 1)
            ReDim Me.m_CommandStyles(CommandCount - 1)
            ReDim Me.m_CommandEnabled(CommandCount - 1)


            Dim Idx As Integer = 0
            Dim SubKey As String
            Dim SubKeyTrim As String
            For Each SubKey In m_ToolOptions.GlobalConfig.ListCommandID
                SubKeyTrim = SubKey.Trim
                ' A blank ID still uses up its slot, so later indices stay aligned with the macro
                ' list; its texts stay Nothing and it is disabled.
                If SubKeyTrim = "" Then
                    Me.m_CommandEnabled(Idx) = False
                    Idx += 1
                Else
                    ' Each lookup sets RC, and ShowLangFileError reports a non-zero RC and sets
                    ' FehlerGefunden. All keys are still read, so every missing key is shown.
                    Me.m_CommandTexts(Idx) = m_Nls.GetNLString(SubKeyTrim & ".CmdText", RC)
                    ShowLangFileError(RC, SubKeyTrim & ".CmdText", FehlerGefunden)
                    Me.m_CommandToolTips(Idx) = m_Nls.GetNLString(SubKeyTrim & ".CmdToolTip", RC)
                    ShowLangFileError(RC, SubKeyTrim & ".CmdToolTip", FehlerGefunden)
                    Me.m_CommandStatusTexts(Idx) = m_Nls.GetNLString(SubKeyTrim & ".CmdStatusText", RC)
                    ShowLangFileError(RC, SubKeyTrim & ".CmdStatusText", FehlerGefunden)
                    Me.m_CommandGroups(Idx) = m_Nls.GetNLString(SubKeyTrim & ".CmdGroup", RC)
                    ShowLangFileError(RC, SubKeyTrim & ".CmdGroup", FehlerGefunden)
                    Me.m_CommandIcons(Idx) = m_Nls.GetNLString(SubKeyTrim & ".CmdIcon", RC)
                    ShowLangFileError(RC, SubKeyTrim & ".CmdIcon", FehlerGefunden)
                    Me.m_CommandStyles(Idx) = m_Nls.GetNLInt(SubKeyTrim & ".CmdStyle", RC)
                    ShowLangFileError(RC, SubKeyTrim & ".CmdStyle", FehlerGefunden)
                    Dim SplitText() As String = Nothing
                    ' Macro entries are matched to IDs by the same index. An ID with no macro
                    ' entry leaves SplitText Nothing, so the command stays disabled.
                    If Idx < m_ToolOptions.GlobalConfig.ListCommandMacros.Count Then
                        ' Entries have the form file;extra. Only the first two parts are used:
                        ' "a.vb;Run" gives DoText "a.vb", a line feed and "Run", provided a.vb
                        ' exists.
                        SplitText = m_ToolOptions.GlobalConfig.ListCommandMacros.Item(Idx).Split(";"c)
                    End If
                    Dim DoText As String = ""
                    If Not SplitText Is Nothing Then
                        If SplitText.Length > 0 Then
                            If System.IO.File.Exists(SplitText(0)) Then
                                DoText = SplitText(0)
                                If SplitText.Length > 1 Then
                                    DoText &= vbLf & SplitText(1)
                                End If
                                ' The status text gets the tool tip and the macro details appended
                                ' on separate lines.
                                Me.m_CommandStatusTexts(Idx) &= vbLf & Me.m_CommandToolTips(Idx) & vbLf & DoText
                                Me.m_CommandEnabled(Idx) = True
                            Else
                                ' A missing file tags the status text with the raw macro entry and
                                ' disables the command.
                                Me.m_CommandStatusTexts(Idx) &= " (Err:" & m_ToolOptions.GlobalConfig.ListCommandMacros.Item(Idx) & ")"
                                Me.m_CommandEnabled(Idx) = False
                            End If
                        End If
                    End If
                    Idx += 1
                End If
            Next
            ' One summary message naming the language file follows all the per-key messages.
            If FehlerGefunden Then
                MsgBox("Correct errors in language file: " & m_Nls.LangFilePath & "\" & m_Nls.LangFileName)
            End If
        Else
            Return False
        End If
        ' Jetzt ES INIT
        Dim LocalList As Generic.List(Of EnvCommand) = New Generic.List(Of EnvCommand)
        Dim Catid As System.Guid
        For Each EnvEntry As String In m_ToolOptions.GlobalConfig.ListCommandEnv
            ' GetEnvList returns the command indices for an environment and sets Catid through its
            ' second argument; entries returning Nothing are skipped.
            Dim TmpList As List(Of Integer) = m_ToolOptions.GlobalConfig.GetEnvList(EnvEntry, Catid)
            If Not TmpList Is Nothing Then
                Dim NewEnv As EnvCommand = New EnvCommand
                NewEnv.CmdDefinition = EnvEntry
                ' Stored as lowercase braced GUID text (the "B" format), which
                ' GetEnvironmentCommands compares against its lowercased argument.
                NewEnv.EnvCatid = Catid.ToString("B").ToLower
                NewEnv.CommandIdxs = TmpList
                LocalList.Add(NewEnv)
            End If
        Next
        Me.m_Environments = LocalList.ToArray
        Me._IsInitialized = (Not FehlerGefunden) And _CommandsUnlocked
        Return Me._IsInitialized
    End Function


    ''' <summary>
    ''' Needs a prior successful initialization, because it uses m_ToolOptions and m_Environments.
    ''' User changes are saved before the data is released.
    ''' </summary>
    Public Function TerminateTool() As Boolean Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.TerminateTool
        m_ToolOptions.SaveMyUserChanges()
        m_CommandTexts = Nothing
        m_CommandToolTips = Nothing
        m_CommandStatusTexts = Nothing
        m_CommandGroups = Nothing
        m_CommandIcons = Nothing
        m_CommandStyles = Nothing
        For i As Integer = 0 To m_Environments.Length - 1
            m_Environments(i).CommandIdxs = Nothing
        Next
        m_Environments = Nothing
        m_Nls = Nothing
        m_SEApplication = Nothing
        Me._IsInitialized = False
        Return True
    End Function

    Public Function GetCommandCount() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandCount
        ' Zero before initialization or after TerminateTool; otherwise the configured ID count,
        ' with blank IDs included.
        If m_CommandTexts Is Nothing Then
            Return 0
        Else
            Return m_CommandTexts.Length
        End If
    End Function

    Public Function GetCommandText(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandText
        ' The getters index the parallel arrays directly, so i must be below GetCommandCount; a
        ' blank-ID slot returns Nothing.
        Return m_CommandTexts(i)
    End Function

    Public Function GetCommandDescription(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandDescription
        Return m_CommandToolTips(i)
    End Function

    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStatusBar
        Return m_CommandStatusTexts(i)
    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandGroup
        Return m_CommandGroups(i)
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandIconFile
        Return m_CommandIcons(i)
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetCommandStyle
        Return m_CommandStyles(i)
    End Function

    Public Function GetHelpContext(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpContext
        ' Help context IDs are one-based: index 0 maps to 1.
        Return i + 1
    End Function

    Public Function GetHelpFile(ByVal i As Short) As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetHelpFile
        Return _HelpFile
    End Function

    Public Sub SetHelpFile(ByVal HelpFile As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.SetHelpFile
        _HelpFile = HelpFile
    End Sub

    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.StartCommand
        If Me._CommandsUnlocked Then
            MsgBox("Oops ,this should not happen!!")
            Exit Sub
        End If

    End Sub

    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetUpdatedUICommand
        ' Returns 1 when the command is enabled and 0 when it is disabled; while commands are
        ' locked, every index gives 0.
        If Not Me._CommandsUnlocked Then Return 0
        If m_CommandEnabled(i) Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' Matches case-insensitively by lowercasing the argument. Returns Nothing when no environment
    ''' matches, an empty collection when the first match has no index list, and otherwise a copy of
    ''' that match's indices.
    ''' </summary>
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As System.Collections.ObjectModel.Collection(Of Integer) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool.GetEnvironmentCommands
        Dim COllektion As System.Collections.ObjectModel.Collection(Of Integer) = Nothing
        For i As Integer = 0 To m_Environments.Length - 1
            If EnvCatid.ToLower = m_Environments(i).EnvCatid Then
                COllektion = New System.Collections.ObjectModel.Collection(Of Integer)
                If m_Environments(i).CommandIdxs Is Nothing Then Return COllektion
                For Each Index As Integer In m_Environments(i).CommandIdxs
                    COllektion.Add(Index)
                Next
                Exit For
            End If
        Next
        Return COllektion
    End Function
    ' --------------------------- Private ------------------------------
    ' Prüft die Version, die vor dem ersten Punkt steht.
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
        Dim erg As Boolean = False
        ' A test version of 0 accepts any application, even Nothing. Otherwise the number before
        ' the first dot must equal the test value; for example, "12.3" gives 12.
        If TestVersion = 0 Then Return True
        If Application Is Nothing Then
            erg = False
        Else
            Dim SeVersions() As String = Application.Version.Split("."c)
            erg = (CInt(SeVersions(0)) = TestVersion)
        End If
        Return erg
    End Function

    ''' <summary>
    ''' Points the NLS object at the language source next to the running assembly and selects
    ''' Culture, falling back to de-DE if the NLS object reports an error. It returns the language
    ''' actually in effect.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String
        m_Nls.LangFilePath = ""
        m_Nls.AppName = "MacRun"
        m_Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        m_Nls.Language = Culture
        If Not m_Nls.LastError = "" Then
            m_Nls.Language = "de-DE"
        End If
        Return m_Nls.Language
    End Function

    ''' <summary>
    ''' Codes 1, 2 and 3 mean a missing key, a substitution error and a value error. Any other
    ''' non-zero code shows an empty message but still sets FoundError.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim Ausgabe As String = ""
        If Not RC = 0 Then
            If RC = 1 Then
                Ausgabe = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                Ausgabe = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                Ausgabe = "Value error: " & Tip
            End If
            MsgBox(Ausgabe, CType(MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, MsgBoxStyle), "MacRun")
            FoundError = True
        End If
    End Sub
    ' Zwischenspeicher von Indices für Commands fürch Environments.
    Private Class EnvCommand
        ''' <summary>
        ''' Holds one environment's definition name, its lowercase catid text and the command
        ''' indices it offers.
        ''' </summary>
        Friend CmdDefinition As String
        Friend EnvCatid As String
        Friend CommandIdxs As Generic.List(Of Integer)
    End Class
End Class
