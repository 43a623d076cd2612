Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SEApplication = SolidEdgeFramework_VALRETIA.Application

''' <summary>
''' Die Passmaßtabelle, wie der Host sie aufruft: Werkzeuginfo, InitializeToolEx mit dem
''' Preferences-Ordner, StartCommand, GetUpdatedUICommand. Meldungsfenster schließt ein Timer.
''' </summary>
Public Class ClsTabTests
    Implements IDisposable

    ''' <summary>
    ''' Environment id used to query the tool. The test passes it upper-cased and still expects
    ''' commands 0 and 1, so GetEnvironmentCommands is expected to match regardless of case.
    ''' </summary>
    Private Const DRAFT_ENV As String = "{08244193-B78D-11d2-9216-00C04F79BE98}"

    ''' <summary>
    ''' The test data (data\SEClasses.txt, data\ClsTab.dft and the Preferences folder) is found
    ''' relative to the test assembly's base directory.
    ''' </summary>
    Private ReadOnly _Dir As String = AppDomain.CurrentDomain.BaseDirectory
    Private ReadOnly _App As SEApplication
    Private ReadOnly _Doc As DraftDocument
    ''' <summary>
    ''' Each test gets its own tool instance, and Dispose calls TerminateTool on it even when
    ''' InitTool never ran.
    ''' </summary>
    Private ReadOnly _Tool As New LanreBex.VALRETIATool
    ''' <summary>
    ''' Holds the text of every message box the timer closed. Tests check it is empty to show that
    ''' no message appeared, or check its content.
    ''' </summary>
    Private ReadOnly _Messages As New List(Of String)
    ''' <summary>
    ''' This is a Windows Forms timer, so it ticks whenever messages are pumped, including inside
    ''' the modal loop of a message box. A tool call that shows a message therefore returns instead
    ''' of blocking the test.
    ''' </summary>
    Private WithEvents _Closer As New Timer With {.Interval = 50}

    Public Sub New()
        ' Both variables are set before the application object is created. The fits file setting
        ' points at the test's SEClasses.txt, and passing Nothing removes the version variable.
        Environment.SetEnvironmentVariable(SEApplication.FitsFileSetting, Path.Combine(_Dir, "data", "SEClasses.txt"))
        Environment.SetEnvironmentVariable(SEApplication.VersionSetting, Nothing)
        _App = New SEApplication
        ' Each test opens its own uniquely named copy, so drawing never changes data\ClsTab.dft
        ' and repeated runs don't collide. Dispose deletes the copy through _Doc.FullName.
        Dim DraftFile As String = Path.Combine(Path.GetTempPath(), "ClsTab_" & Guid.NewGuid.ToString("N") & ".dft")
        File.Copy(Path.Combine(_Dir, "data", "ClsTab.dft"), DraftFile)
        _Doc = CType(_App.Documents.Open(DraftFile), DraftDocument)
        _Closer.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' TerminateTool runs while the timer is still active, so any message raised during
        ' termination is still closed. The copied drawing is deleted last.
        _Tool.TerminateTool()
        _Closer.Stop()
        File.Delete(_Doc.FullName)
    End Sub

    '   schließt jedes Meldungsfenster und merkt sich seinen Text
    Private Sub Closer_Tick(sender As Object, e As EventArgs) Handles _Closer.Tick
        ' The open forms are copied with ToList first, because closing a form removes it from
        ' OpenForms while the loop runs.
        For Each Frm As Form In System.Windows.Forms.Application.OpenForms.Cast(Of Form).ToList
            ' Message boxes are recognised by their runtime type name. Their text comes from the
            ' private field msgbox_text when that field exists; otherwise the window caption is
            ' stored.
            If Frm.GetType.Name = "MessageBoxForm" Then
                Dim TextField = Frm.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                _Messages.Add(If(TextField Is Nothing, Frm.Text, CStr(TextField.GetValue(Frm))))
                ' Closing the box ends its modal loop, so the tool call that showed it can return.
                Frm.Close()
            End If
        Next
    End Sub

    Private Function InitTool(Optional ByVal PrefsFolder As String = Nothing) As Boolean
        ' The language is always German and the application is passed as Object. By default the
        ' Preferences folder next to the tests is used; a folder argument replaces it, as in the
        ' missing-preferences test.
        Return _Tool.InitializeToolEx("de-DE", CObj(_App), If(PrefsFolder, Path.Combine(_Dir, "Preferences")))
    End Function

    Private Sub StartCommand(ByVal Index As Short)
        ' The application's current active document is passed, so activating another sheet or
        ' adding a part document changes what the command works on.
        _Tool.StartCommand(Index, _App.ActiveDocument)
    End Sub

    Private Function Sheet(ByVal Name As String) As Sheet
        ' Sheets are looked up by name: Blatt1 is the working sheet and A3-Hintergrund the
        ' background sheet in ClsTab.dft.
        Return _Doc.Sheets.Item(Name)
    End Function

    Private Function TableTexts(ByVal OnSheet As Sheet) As List(Of String)
        ' Table elements are recognised only by the layer Passmaß. Counting the texts and lines on
        ' that layer shows whether a table was replaced or drawn a second time.
        Return OnSheet.TextBoxes.Cast(Of TextBox).Where(Function(t) t.Layer = "Passmaß").Select(Function(t) t.Text).ToList
    End Function

    Private Function TableLines(ByVal OnSheet As Sheet) As List(Of Line2d)
        Return OnSheet.Lines2d.Cast(Of Line2d).Where(Function(l) l.Layer = "Passmaß").ToList
    End Function

    Private Function RowTexts() As List(Of String)
        ' Reads the first cell of each row of the table model built by the last command, not the
        ' drawn text boxes, so the row order can be compared directly.
        Return LanreBex.VALRETIATool.MyCommands.SETable.Rows.Select(Function(r) r.RowCells(0).Text).ToList
    End Function

    Private Sub StoreOnSheet(ByVal Change As Action(Of LanreBex.TolTableProperties))
        ' Props is created fresh on every call, so only the values set in Change differ from the
        ' defaults. That is why the bottom-left case sets SortAscending = False again.
        Dim Props As New LanreBex.TolTableProperties
        Change(Props)
        LanreBex.TolTableProperties.SavePasTabAttributes(Sheet("Blatt1"), Props)
    End Sub

    <Fact>
    Public Sub ToolInfoAndInitializeToolExWithPreferences()
        ' The tool info works before initialization: its default language is German, and
        ' SetLanguage("en-US") switches the tool name to English.
        Dim Info As New LanreBex.VALRETIAToolInfo
        Assert.Equal("de-DE", Info.GetLanguage())
        Assert.Equal("Passmaßtabelle", Info.GetToolName())
        Assert.Equal("ClsTab", Info.GetToolShortName())
        Assert.Equal(107, Info.GetToolSEVersion())
        Info.SetLanguage("en-US")
        Assert.Equal("Fits table", Info.GetToolName())

        ' With the Preferences folder the tool registers two commands and reads global table
        ' attributes. RightT is 0.015 m, i.e. 15 mm, which gives the right edge 0.420 − 0.015 =
        ' 0.405 in the drawing test.
        Assert.True(InitTool())
        Assert.Equal(2, _Tool.GetCommandCount())
        Assert.Equal("Passmaßtabelle aktualisieren", _Tool.GetCommandText(0))
        Assert.Equal("Einstellungen der Passmaßtabelle bearbeiten", _Tool.GetCommandStatusBar(1))
        ' The upper-cased draft id yields commands 0 and 1, while an id that was never registered
        ' yields Nothing.
        Assert.Equal({0, 1}, _Tool.GetEnvironmentCommands(DRAFT_ENV.ToUpper).ToArray)
        Assert.Null(_Tool.GetEnvironmentCommands("{00000000-0000-0000-0000-000000000000}"))
        Assert.True(LanreBex.VALRETIATool.ToolOptions.HasGlobalPrefs)
        Assert.Equal(0.015, LanreBex.VALRETIATool.ToolOptions.GlobalTableAttributes.RightT)
        _Tool.SetHelpFile("ClsTab.chm")
        Assert.Equal("ClsTab.chm", _Tool.GetHelpFile(0))
        Assert.Empty(_Messages)
    End Sub

    <Fact>
    Public Sub InitializeToolExRefusesOtherVersionAndReportsMissingPreferences()
        ' Major version 106 is refused. InitializeToolEx returns False and command 0 is then
        ' reported as disabled (0).
        _App.Version = "106.0.0.0"
        Assert.False(InitTool())
        Assert.Equal(0, _Tool.GetUpdatedUICommand(0))

        _App.Version = "107.0.0.0"
        ' A fresh GUID-named folder under the temp path never exists, so initialization still
        ' succeeds, but without global preferences and with exactly one message that names
        ' ClsTab.xml.
        Dim Missing As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))
        Assert.True(InitTool(Missing))
        Assert.False(LanreBex.VALRETIATool.ToolOptions.HasGlobalPrefs)
        Assert.Single(_Messages)
        Assert.Contains("ClsTab.xml", _Messages(0))
    End Sub

    <Fact>
    Public Sub Command0DrawsTheTableOnTheWorkingSheetAndReplacesIt()
        InitTool()
        StartCommand(0)

        Dim Blatt1 As Sheet = Sheet("Blatt1")
        Dim Texts As List(Of String) = TableTexts(Blatt1)
        ' Kopf der Tabellenform Abmaße und Grenzmaße, die tolerierten Maße (das 50er nicht): die
        ' Passung H7/g6 gibt zwei Zeilen, gleich große Maße bleiben in ihrer Reihenfolge
        Assert.Contains("Maß", Texts)
        ' The header shows the Abmaße and Grenzmaße form, so the limits-only header Höchstmaß is
        ' absent.
        Assert.Contains("Abmaße", Texts)
        Assert.Contains("Grenzmaße", Texts)
        Assert.DoesNotContain("Höchstmaß", Texts)
        ' For 16 the g6 row comes before H7, while for 40 H7 comes before g6, so rows with equal
        ' size keep their drawing order. "25 " carries only a tolerance and no fit class, and the
        ' untoleranced 50 gets no row.
        Assert.Equal({"16 g6", "16 H7", "25 ", "40 H7", "40 g6"}, RowTexts())
        Assert.Contains("+0.100", Texts)
        Assert.Contains("-0.100", Texts)
        ' Worked values: 40 H7 upper = 40 + 0.025 = 40.025; 16 g6 lower = 16 − 0.017 = 15.983; 40
        ' g6 upper = 40 − 0.009 = 39.991 and its lower deviation is −0.025.
        Assert.Contains("40.025", Texts)     ' Höchstmaß 40 H7
        Assert.Contains("15.983", Texts)     ' Mindestmaß 16 g6
        Assert.Contains("-0.025", Texts)     ' unteres Abmaß 40 g6 (Welle der Passung)
        Assert.Contains("39.991", Texts)     ' Höchstmaß 40 g6
        Assert.DoesNotContain(Texts, Function(t) t.StartsWith("50"))

        ' oben rechts: 15 mm vom Rand, eine Zeilenhöhe tiefer (ClsTab.xml)
        Dim Lines As List(Of Line2d) = TableLines(Blatt1)
        ' Right edge: 0.420 − 0.015 = 0.405 m. Top: 0.297 − 0.015 − 0.006 = 0.276 m, i.e. the 15
        ' mm border plus one 6 mm row height.
        Assert.Equal(0.405, Lines.Max(Function(l) Math.Max(l.X1, l.X2)), 6)
        Assert.Equal(0.297 - 0.015 - 0.006, Lines.Max(Function(l) Math.Max(l.Y1, l.Y2)), 6)
        ' After drawing, the sheet's active layer must be Default again, and the table attributes
        ' must be stored on the sheet.
        Assert.Equal("Default", Blatt1.Layers.ActiveLayer.Name)
        Assert.True(LanreBex.TolTableProperties.HasPasTabAttributes(Blatt1))

        ' nochmals: die Tabelle wird ersetzt, nicht verdoppelt
        Dim Count As Integer = Texts.Count + Lines.Count
        ' Running command 0 again must leave the same number of table texts and lines, and the
        ' command must end itself so no current command remains.
        StartCommand(0)
        Assert.Equal(Count, TableTexts(Blatt1).Count + TableLines(Blatt1).Count)
        Assert.Null(LanreBex.VALRETIATool.MyCommands.CurrentCommand)
    End Sub

    <Fact>
    Public Sub FilterAndSortOrderChangeTheRows()
        InitTool()
        ' OnlyClasses keeps the four fit rows, and OnlyTolerances keeps only the "25 " row.
        StoreOnSheet(Sub(p) p.Filter = LanreBex.TolTableProperties.DimFilterConstants.OnlyClasses)
        StartCommand(0)
        Assert.Equal({"16 g6", "16 H7", "40 H7", "40 g6"}, RowTexts())

        StoreOnSheet(Sub(p) p.Filter = LanreBex.TolTableProperties.DimFilterConstants.OnlyTolerances)
        StartCommand(0)
        Assert.Equal({"25 "}, RowTexts())

        ' absteigend, oben: größtes Maß zuerst; unten kehrt sich die Reihenfolge um
        StoreOnSheet(Sub(p) p.SortAscending = False)
        StartCommand(0)
        Assert.Equal({"40 g6", "40 H7", "25 ", "16 H7", "16 g6"}, RowTexts())
        StoreOnSheet(Sub(p)
                         p.SortAscending = False
                         p.SelectPos = LanreBex.TolTableProperties.TablePosition.BottomLeft
                     End Sub)
        StartCommand(0)
        Assert.Equal({"16 g6", "16 H7", "25 ", "40 H7", "40 g6"}, RowTexts())
    End Sub

    <Fact>
    Public Sub AutoAlignDocksTheTableOnTheTitleBlock()
        InitTool()
        ' With AutoAlign at BottomRight the table docks on the frame and title block: right edge
        ' 0.41 m and bottom 0.05 m, instead of the border offsets.
        StoreOnSheet(Sub(p)
                         p.AutoAlign = True
                         p.SelectPos = LanreBex.TolTableProperties.TablePosition.BottomRight
                     End Sub)
        StartCommand(0)
        Dim Lines As List(Of Line2d) = TableLines(Sheet("Blatt1"))
        ' rechts am Rahmen (410 mm), unten auf dem Schriftfeld (50 mm)
        Assert.Equal(0.41, Lines.Max(Function(l) Math.Max(l.X1, l.X2)), 6)
        Assert.Equal(0.05, Lines.Min(Function(l) Math.Min(l.Y1, l.Y2)), 6)
    End Sub

    <Fact>
    Public Sub NothingIsDrawnOnABackgroundSheetOrOutsideADraft()
        InitTool()
        ' On the background sheet nothing is drawn and no attributes are stored. With a part
        ' document active, Blatt1 stays empty and, unlike the missing-document case, no message
        ' appears.
        Dim Background As Sheet = Sheet("A3-Hintergrund")
        Dim Before As Integer = Background.Lines2d.Count
        Background.Activate()
        StartCommand(0)
        Assert.Equal(Before, Background.Lines2d.Count)
        Assert.Empty(TableTexts(Background))
        Assert.False(LanreBex.TolTableProperties.HasPasTabAttributes(Background))

        _App.Documents.Add("SolidEdge.PartDocument")
        StartCommand(0)
        Assert.Empty(TableTexts(Sheet("Blatt1")))
        Assert.Empty(_Messages)
    End Sub

    <Fact>
    Public Sub Command1DialogDrawsStoresAndIsEndedByCommand0()
        InitTool()
        ' Command 1 shows its dialog, whose info label contains A3-Hintergrund and the sizes
        ' 297.00 mm and 420.00 mm. FormToTop(True) hides the dialog and FormToTop(False) shows it
        ' again.
        StartCommand(1)
        Dim Cmd = LanreBex.VALRETIATool.MyCommands.CurrentCommand
        Dim Dlg As LanreBex.frmMain = CType(Cmd.TCommandInfo.Dialog, LanreBex.frmMain)
        Assert.True(Dlg.Visible)
        Assert.Contains("A3-Hintergrund", Dlg.lblInfo.Text)
        Assert.Contains("297.00 mm", Dlg.lblInfo.Text)
        Assert.Contains("420.00 mm", Dlg.lblInfo.Text)
        LanreBex.VALRETIATool.MyCommands.FormToTop(True)
        Assert.False(Dlg.Visible)
        LanreBex.VALRETIATool.MyCommands.FormToTop(False)
        Assert.True(Dlg.Visible)

        ' Grenzmaße unten links, 30 mm / 20 mm vom Rand
        Dlg.cboForm.SelectedIndex = LanreBex.TolTableProperties.TableForm.Limits
        Dlg.cboPos.SelectedIndex = LanreBex.TolTableProperties.TablePosition.BottomLeft
        Dlg.txtOffsetX.Text = "30 mm"
        Dlg.txtOffsetY.Text = "20 mm"
        Dlg.btnDraw.PerformClick()
        Dim Blatt1 As Sheet = Sheet("Blatt1")
        Assert.Equal(0.03, TableLines(Blatt1).Min(Function(l) Math.Min(l.X1, l.X2)), 6)
        Assert.Equal(0.02, TableLines(Blatt1).Min(Function(l) Math.Min(l.Y1, l.Y2)), 6)
        Assert.DoesNotContain("Abmaße", TableTexts(Blatt1))

        ' Save stores the dialog values on the sheet, and the offset reads back as LeftB 0.03.
        ' Delete removes the drawn table.
        Dlg.btnSave.PerformClick()
        Dim Stored = LanreBex.TolTableProperties.ReadPasTabAttributes(Blatt1)
        Assert.Equal(LanreBex.TolTableProperties.TablePosition.BottomLeft, Stored.SelectPos)
        Assert.Equal(0.03, Stored.LeftB, 6)

        Dlg.btnDelete.PerformClick()
        Assert.Empty(TableTexts(Blatt1))

        ' Befehl 0 beendet Befehl 1 und zeichnet mit den gespeicherten Werten
        StartCommand(0)
        Assert.False(Cmd.IsStarted)
        Assert.False(Dlg.Visible)
        Assert.Equal(0.02, TableLines(Blatt1).Min(Function(l) Math.Min(l.Y1, l.Y2)), 6)
        Assert.Contains("Grenzmaße", TableTexts(Blatt1))

        ' Schließen beendet den Befehl
        StartCommand(1)
        Assert.True(Dlg.Visible)
        Dlg.btnClose.PerformClick()
        Assert.Null(LanreBex.VALRETIATool.MyCommands.CurrentCommand)
        Assert.False(Dlg.Visible)
        Assert.Empty(_Messages)
    End Sub

    <Fact>
    Public Sub GetUpdatedUICommandOnlyOnAWorkingSheet()
        ' On the working sheet both commands are enabled. The background sheet disables command 1,
        ' and an active part document disables command 0.
        InitTool()
        Assert.Equal(1, _Tool.GetUpdatedUICommand(0))
        Assert.Equal(1, _Tool.GetUpdatedUICommand(1))
        Sheet("A3-Hintergrund").Activate()
        Assert.Equal(0, _Tool.GetUpdatedUICommand(1))
        _App.Documents.Add("SolidEdge.PartDocument")
        Assert.Equal(0, _Tool.GetUpdatedUICommand(0))
    End Sub

End Class
