Imports System.Xml.Serialization
Imports VALRETIATool.VALRETIAToolInterfaces
Imports SE = SolidEdgeFramework_VALRETIA

''' <summary>
''' Der Bemaßungseditor, wie der Host ihn aufruft: VALRETIAToolInfo, dann VALRETIATool mit der
''' Solid-Edge-Anwendung (Stand-in) und StartCommand mit dem aktiven Dokument. Die privaten Optionen
''' liegen je Test in einem eigenen Konfigurationsordner (XDG_CONFIG_HOME).
''' </summary>
Public Class DimEdTests
    Implements IDisposable

    ''' <summary>
    ''' These are the environment ids that VALRETIATool registers for command 0. The draft id is
    ''' passed upper-cased to show that matching ignores case.
    ''' </summary>
    Private Const DRAFT_CATID As String = "{08244193-B78D-11d2-9216-00C04F79BE98}"
    Private Const PART_CATID As String = "{26618396-09D6-11d1-BA07-080036230602}"

    ''' <summary>
    ''' A uniquely named config folder per test. The constructor sets it as XDG_CONFIG_HOME, and
    ''' Dispose deletes it recursively, so option files written in one test don't reach another.
    ''' </summary>
    Private ReadOnly _ConfigHome As String = Path.Combine(Path.GetTempPath(), "DimEdTests_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _SEApp As New SE.Application
    ''' <summary>
    ''' Stays Nothing until a test creates a tool, so Dispose only calls TerminateTool when one
    ''' exists.
    ''' </summary>
    Private _Tool As IPBUTool

    Public Sub New()
        Directory.CreateDirectory(_ConfigHome)
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", _ConfigHome)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' TerminateTool saves the user options into the config folder, so it must run before that
        ' folder is deleted.
        If _Tool IsNot Nothing Then _Tool.TerminateTool()
        Directory.Delete(_ConfigHome, True)
    End Sub

    ' InitializeTool und StartCommand wie der Host; gibt das geöffnete Formular zurück
    Private Function StartTool(ByVal Language As String) As Form
        ' A new instance on each call. InitializeTool takes the application ByRef As Object, so it
        ' is passed through a local variable.
        _Tool = New RalvoVan.VALRETIATool
        Dim AppObj As Object = _SEApp
        Assert.True(_Tool.InitializeTool(Language, AppObj))
        Dim Doc As Object = _SEApp.Documents.Add("Part")
        _Tool.StartCommand(0, Doc)
        ' DoEvents lets the form that StartCommand opened become visible before ToolForm looks for
        ' it.
        Application.DoEvents()
        Return ToolForm()
    End Function

    Private Shared Function ToolForm() As Form
        ' Returns the first open form of either editor type, or Nothing when no command form is
        ' open.
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) TypeOf f Is RalvoVan.frmMain OrElse TypeOf f Is RalvoVan.frmMainGroups)
    End Function

    ' schließt jede Meldung, die während Action erscheint; gibt ihre Anzahl zurück
    Private Shared Function CountClosedMessages(ByVal Action As Action) As Integer
        ' While Action runs, a 100 ms Forms timer closes every modal form and counts it; the
        ' lambda captures Count. Disposing the timer afterwards stops it from closing later
        ' messages.
        Dim Count As Integer = 0
        Dim Closer As New Timer With {.Interval = 100}
        AddHandler Closer.Tick, Sub()
                                    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                        If f.Modal Then Count += 1 : f.Close()
                                    Next
                                End Sub
        Closer.Start()
        Action()
        Closer.Dispose()
        Return Count
    End Function

    <Fact>
    Public Sub ToolInfo_NamesFromLanguageFile_UnknownLanguageFallsBackToGerman()
        Dim Info As IPBUToolInfo = New RalvoVan.VALRETIAToolInfo
        Assert.Equal("de-DE", Info.GetLanguage)
        Assert.Equal("DimEd", Info.GetToolShortName)
        Assert.Equal(107, Info.GetToolSEVersion)

        Info.SetLanguage("en-US")
        Assert.Equal("en-US", Info.GetLanguage)
        Assert.Equal("Dimension Editor", Info.GetToolName)
        Assert.Equal("Easily change special representations of dimensions", Info.GetToolDescription)

        ' fr-FR produces exactly one message, after which the language falls back to German.
        Assert.Equal(1, CountClosedMessages(Sub() Info.SetLanguage("fr-FR")))
        Assert.Equal("de-DE", Info.GetLanguage)
        Assert.Equal("Bemaßungseditor", Info.GetToolName)
    End Sub

    <Fact>
    Public Sub InitializeTool_Version107Unlocks_OtherVersionLocks()
        ' With version 107 the tool unlocks and registers one command for both the draft and the
        ' part environment.
        Dim AppObj As Object = _SEApp
        _Tool = New RalvoVan.VALRETIATool
        Assert.True(_Tool.InitializeTool("en-US", AppObj))
        Assert.Equal(1, _Tool.GetCommandCount)
        Assert.Equal("Dimension Editor", _Tool.GetCommandText(0))
        Assert.Equal("Edit special representations of dimensions", _Tool.GetCommandDescription(0))
        Assert.Equal({0}, _Tool.GetEnvironmentCommands(DRAFT_CATID.ToUpper))
        Assert.Equal({0}, _Tool.GetEnvironmentCommands(PART_CATID))
        Assert.Null(_Tool.GetEnvironmentCommands("{00000000-0000-0000-0000-000000000000}"))
        Assert.Equal(1, _Tool.GetUpdatedUICommand(0))
        ' The tool is terminated before the second instance is created, because the application,
        ' options and command in VALRETIATool are Shared.
        _Tool.TerminateTool()

        ' With major version 106, InitializeTool returns False and the command is reported as
        ' disabled. StartCommand then opens no form.
        _SEApp.Version = "106.0.0.0"
        _Tool = New RalvoVan.VALRETIATool
        Assert.False(_Tool.InitializeTool("de-DE", AppObj))
        Assert.Equal(0, _Tool.GetUpdatedUICommand(0))
        Dim Doc As Object = _SEApp.Documents.Add("Draft")
        _Tool.StartCommand(0, Doc)
        Assert.Null(ToolForm)
    End Sub

    <Fact>
    Public Sub StartCommand_ShowsMainForm_OrGroupsFormFromOptionFile()
        ' With default options, frmMain is shown floating at the default screen position.
        Dim Frm As Form = StartTool("de-DE")
        Assert.IsType(Of RalvoVan.frmMain)(Frm)
        Assert.True(Frm.Visible)
        ' schwebend (Vorgabe), keine Position gespeichert: Vorgabeposition auf dem Bildschirm
        Assert.Equal(New Drawing.Point(RalvoVan.FORM_DEF_X, RalvoVan.FORM_DEF_Y), Frm.Location)
        _Tool.TerminateTool()

        ' Optionsdatei, wie InitToolOptions sie ablegt
        Dim OptFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VALRETIA\VALRETIA_Tools")
        Using W As New StreamWriter(Path.Combine(OptFolder, "RalvoVan.ToolPrivateProperties.xml"))
            Call New XmlSerializer(GetType(RalvoVan.ToolPrivateProperties)).Serialize(W, New RalvoVan.ToolPrivateProperties With {.FormType = RalvoVan.ToolPrivateProperties.FormTypes.GroupsForm})
        End Using
        Frm = StartTool("de-DE")
        Assert.IsType(Of RalvoVan.frmMainGroups)(Frm)
        Assert.Same(_SEApp, CType(Frm, RalvoVan.frmMainGroups).SECmd.Application)
    End Sub

    <Fact>
    Public Sub Idle_HidesFormWhileMinimised_ShowsItOtherwise()
        Dim Frm As Form = StartTool("de-DE")
        ' WindowState 1 counts as minimised; VALRETIATool passes WindowState = 1 to FormToTop.
        ' Idle hides the form and shows it again once the state is 0.
        _SEApp.WindowState = 1
        _SEApp.DoIdle()
        Assert.False(Frm.Visible)
        _SEApp.WindowState = 0
        _SEApp.DoIdle()
        Assert.True(Frm.Visible)
    End Sub

    <Fact>
    Public Sub Deactivate_HidesForm_IdleLeavesItHiddenUntilActivate()
        Dim Frm As RalvoVan.frmMain = StartTool("de-DE")
        ' Deactivate hides the form, idle does not bring it back, and only Activate shows it
        ' again.
        Frm.SECmd.RaiseDeactivate()
        Assert.False(Frm.Visible)
        _SEApp.DoIdle()
        Assert.False(Frm.Visible)
        Frm.SECmd.RaiseActivate()
        Assert.True(Frm.Visible)
    End Sub

    <Fact>
    Public Sub CommandDone_ClosesAndDisposesForm()
        Dim Frm As RalvoVan.frmMain = StartTool("de-DE")
        ' FormType geändert, während der Befehl läuft: es gilt das gezeigte Formular
        RalvoVan.VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(RalvoVan.ToolPrivateProperties)).FormType = RalvoVan.ToolPrivateProperties.FormTypes.GroupsForm
        Dim Cmd = Frm.SECmd
        Cmd.RaiseDeactivate()
        Assert.False(Frm.Visible)
        Cmd.Done = True
        Assert.True(Frm.IsDisposed)
        Assert.Null(Frm.SECmd)
        Assert.Null(ToolForm)
    End Sub

    <Fact>
    Public Sub ChangedOption_SavedByTerminateTool_ReadByNewStart()
        ' Options changed in memory are saved by TerminateTool and read on the next start:
        ' GroupsForm and not floating.
        _Tool = New RalvoVan.VALRETIATool
        Dim AppObj As Object = _SEApp
        _Tool.InitializeTool("de-DE", AppObj)
        Dim Opt As RalvoVan.ToolPrivateProperties = RalvoVan.VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(RalvoVan.ToolPrivateProperties))
        Opt.FormType = RalvoVan.ToolPrivateProperties.FormTypes.GroupsForm
        Opt.FormFloating = False
        _Tool.TerminateTool()

        ' angedockt, ohne Solid-Edge-Fenster (hWnd 0): ebenfalls die Vorgabeposition
        Dim Frm As Form = StartTool("de-DE")
        Assert.IsType(Of RalvoVan.frmMainGroups)(Frm)
        Assert.Equal(New Drawing.Point(RalvoVan.FORM_DEF_X, RalvoVan.FORM_DEF_Y), Frm.Location)
        Opt = RalvoVan.VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(RalvoVan.ToolPrivateProperties))
        Assert.False(Opt.FormFloating)
    End Sub

End Class
