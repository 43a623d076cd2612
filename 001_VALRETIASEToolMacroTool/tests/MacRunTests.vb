Imports VALRETIATool.VALRETIAToolInterfaces1
Imports MacRunTool = VALRETIA.SETool.MacroTool.VALRETIATool

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' MacRun, aufgerufen wie vom Host: IPBUTool mit einem Voreinstellungsordner, der MacRun.xml enthält.
''' Die Sprachdateien liegen im Ordner Languages neben der Tool-DLL (Testausgabe).
''' </summary>
Public Class MacRunTests

    ''' <summary>
    ''' Two environment CATIDs for the Env entries; the tests look them up in both upper and lower
    ''' case, so the tool has to match them without regard to case.
    ''' </summary>
    Private Const PART_CATID As String = "{26618396-09D6-11d1-BA07-080036230602}"
    Private Const DRAFT_CATID As String = "{08244193-B78D-11d2-9216-00C04F79BE98}"

    ' Neuer leerer Voreinstellungsordner
    Private Shared Function NewFolder() As String
        ' A GUID in "N" format (32 hex digits, no hyphens) makes each folder name unique, so every
        ' test starts from its own empty preference folder.
        Dim Dir As String = Path.Combine(Path.GetTempPath, "MacRunTest_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Dir)
        Return Dir
    End Function

    Private Shared Sub WritePrefs(Dir As String, IDs() As String, Macros() As String, Envs() As String)
        ' Element names follow the XmlRoot, XmlArray and XmlArrayItem names of MacRunConfig. The
        ' three lists are paired by position, so entry i of Macros belongs to ID i, and a shorter
        ' Macros array leaves the last commands without a macro.
        Dim Xml As XElement = <MacRun>
                                  <ListCommandID><%= From S In IDs Select <ID><%= S %></ID> %></ListCommandID>
                                  <ListCommandMacros><%= From S In Macros Select <Macro><%= S %></Macro> %></ListCommandMacros>
                                  <ListCommandEnv><%= From S In Envs Select <Env><%= S %></Env> %></ListCommandEnv>
                              </MacRun>
        ' The tool looks for exactly this file name in the preference folder; the test without the
        ' file expects a message naming Dir plus "\MacRun.xml".
        Xml.Save(Path.Combine(Dir, "MacRun.xml"))
    End Sub

    ' Startet das Tool wie der Host, mit der Solid-Edge-Anwendung; Meldungen schließt der Test.
    Private Shared Function Init(Tool As IPBUTool, Language As String, Dir As String, Messages As List(Of String)) As Boolean
        ' A MsgBox during InitializeToolEx would block the test, so the closer shuts each one. Its
        ' texts are appended rather than replacing the list, so a caller that reuses one list must
        ' clear it first.
        Dim App As Object = New SolidEdgeFramework_VALRETIA.Application
        Using Closer As New MsgBoxCloser
            Init = Tool.InitializeToolEx(Language, App, Dir)
            Messages.AddRange(Closer.Messages)
        End Using
    End Function

    <Fact>
    Public Sub InitializeToolEx_BuildsCommandTable()
        Dim Dir As String = NewFolder()
        Dim Macro1 As String = Path.Combine(Dir, "Stueckliste.exe")
        File.WriteAllText(Macro1, "")
        Dim Missing As String = Path.Combine(Dir, "Fehlt.exe")
        ' Macro1 exists and carries the fields "/auto" and "rest". Fehlt.exe is never created, and
        ' Macro3 gets no macro entry, which gives one present, one missing and one absent macro.
        WritePrefs(Dir, {"Macro1", "Macro2", "Macro3"}, {Macro1 & ";/auto;rest", Missing & ";x"}, {})
        Dim Tool As IPBUTool = New MacRunTool
        Dim Messages As New List(Of String)

        Assert.True(Init(Tool, "en-US", Dir, Messages))
        Assert.Empty(Messages)
        Assert.Equal(3, Tool.GetCommandCount)
        Assert.Equal({"Parts list", "Title block", "Check sizes"}, {Tool.GetCommandText(0), Tool.GetCommandText(1), Tool.GetCommandText(2)})
        Assert.Equal("Create the parts list", Tool.GetCommandDescription(0))
        Assert.Equal("Macros", Tool.GetCommandGroup(2))
        Assert.Equal("Macro2.bmp", Tool.GetCommandIconFile(1))
        Assert.Equal(0, Tool.GetCommandStyle(1))
        ' Makro vorhanden: Statustext + Tooltip + Makropfad + zweites Feld, Befehl frei
        Assert.Equal("Creates the parts list of the active document" & vbLf & "Create the parts list" & vbLf & Macro1 & vbLf & "/auto", Tool.GetCommandStatusBar(0))
        ' 1 marks an enabled command, 0 a disabled one.
        Assert.Equal(1, Tool.GetUpdatedUICommand(0))
        ' Makrodatei fehlt: (Err:Eintrag), gesperrt
        Assert.Equal("Fills in the title block from the file properties (Err:" & Missing & ";x)", Tool.GetCommandStatusBar(1))
        Assert.Equal(0, Tool.GetUpdatedUICommand(1))
        ' Kein Makroeintrag: Statustext unverändert, gesperrt
        Assert.Equal("Checks the dimensions of the active document", Tool.GetCommandStatusBar(2))
        Assert.Equal(0, Tool.GetUpdatedUICommand(2))

        ' Leerer Eintrag: seine Stelle bleibt gesperrt, die folgenden Befehle und Makros behalten ihre Stelle
        WritePrefs(Dir, {"Macro1", " ", "Macro3"}, {Macro1, "", Macro1}, {})
        Tool = New MacRunTool
        Assert.True(Init(Tool, "en-US", Dir, Messages))
        ' The blank ID yields Nothing as its text instead of shifting Macro3 down to index 1.
        Assert.Equal({"Parts list", Nothing, "Check sizes"}, {Tool.GetCommandText(0), Tool.GetCommandText(1), Tool.GetCommandText(2)})
        Assert.Equal({1, 0, 1}, {Tool.GetUpdatedUICommand(0), Tool.GetUpdatedUICommand(1), Tool.GetUpdatedUICommand(2)})
    End Sub

    <Fact>
    Public Sub InitializeToolEx_WithoutPreferenceFile_ReturnsFalse()
        Dim Dir As String = NewFolder()
        Dim Messages As New List(Of String)

        ' Ohne Sprache gilt de-DE
        Assert.False(Init(New MacRunTool, "", Dir, Messages))
        ' An empty language falls back to de-DE, hence the German message; the path in it is Dir
        ' plus "\MacRun.xml".
        Assert.Equal({"MacRun: Die Voreinstellungsdatei " & Dir & "\MacRun.xml wurde nicht gefunden."}, Messages.ToArray)

        Messages.Clear()
        ' With an empty folder path, initialization fails silently and shows no message.
        Assert.False(Init(New MacRunTool, "de-DE", "", Messages))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub InitializeToolEx_KeyMissingInLanguageFile_NotInitialized()
        Dim Dir As String = NewFolder()
        WritePrefs(Dir, {"Macro1", "Unbekannt"}, {}, {})
        Dim Messages As New List(Of String)

        Assert.False(Init(New MacRunTool, "de-DE", Dir, Messages))
        ' There is one message for each missing key of "Unbekannt", from CmdText at index 0 to
        ' CmdStyle at index 5, and then a seventh that names the language file to correct.
        Assert.Equal(7, Messages.Count)
        Assert.Equal("MacRun: Key: Unbekannt.CmdText not found", Messages(0))
        Assert.Equal("MacRun: Key: Unbekannt.CmdStyle not found", Messages(5))
        Assert.Contains("Correct errors in language file: ", Messages(6))
        Assert.EndsWith("MacRun.de-DE.lng", Messages(6))
    End Sub

    <Fact>
    Public Sub GetEnvironmentCommands_GivesCommandIndexesOfEnvironment()
        Dim Dir As String = NewFolder()
        ' The first entry lists "Macro1, macro3" with a space and different case, and the expected
        ' indexes 0 and 2 show that IDs are trimmed and compared ignoring case. Macro9 is no known
        ' ID and "Part" is no GUID, so those entries give no environment.
        WritePrefs(Dir, {"Macro1", "Macro2", "Macro3"}, {}, {PART_CATID & ";Macro1, macro3", DRAFT_CATID & ";Macro2", "{11111111-2222-3333-4444-555555555555};Macro9", "Part;Macro1"})
        Dim Tool As IPBUTool = New MacRunTool

        Assert.True(Init(Tool, "de-DE", Dir, New List(Of String)))
        Assert.Equal({0, 2}, Tool.GetEnvironmentCommands(PART_CATID.ToUpper).ToArray)
        Assert.Equal({0, 2}, Tool.GetEnvironmentCommands(PART_CATID.ToLower).ToArray)
        Assert.Equal({1}, Tool.GetEnvironmentCommands(DRAFT_CATID).ToArray)
        ' Eintrag mit unbekannter ID: keine Umgebung
        Assert.Null(Tool.GetEnvironmentCommands("{11111111-2222-3333-4444-555555555555}"))
        ' This CATID differs from PART_CATID in one digit and appears in no entry, so it also
        ' gives Nothing.
        Assert.Null(Tool.GetEnvironmentCommands("{26618394-09D6-11d1-BA07-080036230602}"))
    End Sub

    <Fact>
    Public Sub HelpFileAndContext()
        Dim Tool As IPBUTool = New MacRunTool
        ' This works without InitializeToolEx. GetHelpFile returns the same file for any index,
        ' and the help context is the command index plus one (0 gives 1, 2 gives 3).
        Tool.SetHelpFile("C:\Hilfe\MacRun.chm")
        Assert.Equal("C:\Hilfe\MacRun.chm", Tool.GetHelpFile(2))
        Assert.Equal(1, Tool.GetHelpContext(0))
        Assert.Equal(3, Tool.GetHelpContext(2))
    End Sub

    <Fact>
    Public Sub TerminateTool_SavesUserChanges()
        Dim Dir As String = NewFolder()
        WritePrefs(Dir, {"Macro1"}, {}, {PART_CATID & ";Macro1"})
        Dim Tool As IPBUTool = New MacRunTool
        Assert.True(Init(Tool, "de-DE", Dir, New List(Of String)))

        ' Änderung des Benutzers an seinen Optionen
        Dim UserDir As String = NewFolder()
        ' ToolOptions is shared on the tool class, so the user save path can be redirected to a
        ' fresh folder before TerminateTool writes the user configuration.
        MacRunTool.ToolOptions.PrivatePath = UserDir
        MacRunTool.ToolOptions.UserConfig.ListCommandID.Add("MeinMakro")

        Assert.True(Tool.TerminateTool)
        ' The user file is named after the full type name of MacRunConfig plus ".xml"; after
        ' termination the command table is empty.
        Dim Saved As String = File.ReadAllText(Path.Combine(UserDir, "VALRETIA.SETool.MacroTool.MacRunConfig.xml"))
        Assert.Contains("<ID>MeinMakro</ID>", Saved)
        Assert.Equal(0, Tool.GetCommandCount)
    End Sub

End Class
