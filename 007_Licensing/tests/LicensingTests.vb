Imports System.Drawing
Imports HarmonyLib

''' <summary>
''' Starts Licensing.exe as a user does (My.Application opens frmMain), each run in an AppDomain of
''' its own whose entry assembly it is, so it finds Languages, Tools and Preferences beside itself.
''' A background thread drives the window; each job returns "OK" or what went wrong. Settings go to
''' a new HOME (Mono keeps its registry there). End is caught, so the test process keeps running.
''' </summary>
Public Class LicensingTests
    Implements IDisposable

    Private Shared ReadOnly BinDir As String = Path.GetDirectoryName(New Uri(GetType(LicensingTests).Assembly.CodeBase).LocalPath)

    Private Shared Sub AssertOK(Result As String)
        Assert.True(Result = "OK", Result)
    End Sub

    ''' <summary>Settings folder of one test, removed afterwards.</summary>
    Private ReadOnly Home As String = Path.Combine(Path.GetTempPath(), "lictest-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(Home)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(Home, True)
    End Sub

    Private Shared Function RunLicensing(Job As String, SEVersion As String, Home As String) As String
        Environment.SetEnvironmentVariable("HOME", Home)
        Environment.SetEnvironmentVariable("VALRETIA_SE_VERSION", SEVersion)
        Dim Domain As AppDomain = AppDomain.CreateDomain(Job, Nothing, New AppDomainSetup With {.ApplicationBase = BinDir})
        Domain.SetData("Job", Job)
        Domain.DoCallBack(AddressOf Arm)
        Domain.ExecuteAssembly(Path.Combine(BinDir, "Licensing.exe"))
        Dim Result As String = CStr(Domain.GetData("Result"))
        AppDomain.Unload(Domain)
        Return Result
    End Function

    ''' <summary>The licence utility, as the user runs it after the window (reads the same settings).</summary>
    Private Shared Function RunUtility(Home As String, Args As String) As String
        Dim Psi As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(BinDir, "LicenseCommandVB.exe") & """ " & Args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Psi.EnvironmentVariables("HOME") = Home
        Psi.EnvironmentVariables("VALRETIA_SE_VERSION") = "107"
        Psi.EnvironmentVariables("LANG") = "en_US.UTF-8"
        Using P As Diagnostics.Process = Diagnostics.Process.Start(Psi)
            Dim Output As String = P.StandardOutput.ReadToEnd()
            P.WaitForExit(60000)
            Return Output
        End Using
    End Function

#Region "Driver (runs in the program's AppDomain)"

    Private Shared Sub Arm()
        ' Mono reads HOME once a process; the registry of this run goes to the HOME set for it
        GetType(Object).Assembly.GetType("Microsoft.Win32.KeyHandler").GetField("user_store", BindingFlags.NonPublic Or BindingFlags.Static) _
            .SetValue(Nothing, Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".mono", "registry"))
        SEAddinToolInfo.SetLanguage("en-US")
        Dim H As New Harmony("licensing.tests.endapp")
        H.Patch(GetType(CompilerServices.ProjectData).GetMethod("EndApp"),
                prefix:=New HarmonyMethod(GetType(LicensingTests).GetMethod("EndAppPrefix", BindingFlags.NonPublic Or BindingFlags.Static)))
        Dim T As New Thread(AddressOf Drive) With {.IsBackground = True}
        T.Start()
    End Sub

    ''' <summary>End in the program: noted instead of ending the test process.</summary>
    Private Shared Function EndAppPrefix() As Boolean
        AppDomain.CurrentDomain.SetData("EndApp", True)
        Return False
    End Function

    Private Shared Sub Drive()
        Dim Result As String
        Try
            Dim Main As Form = WaitForm(Function(f) f.Name = "frmMain" AndAlso f.Visible)
            Dim Job As MethodInfo = GetType(LicensingTests).GetMethod(CStr(AppDomain.CurrentDomain.GetData("Job")), BindingFlags.NonPublic Or BindingFlags.Static)
            Job.Invoke(Nothing, {Main})
            Result = "OK"
        Catch ex As Exception
            Result = If(ex.InnerException, ex).ToString()
        End Try
        AppDomain.CurrentDomain.SetData("Result", Result)
        ' Mono writes its registry out when the process ends; this AppDomain ends before that
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VALRETIA\SE Tools\Version 107")
            If Key IsNot Nothing Then Key.Flush()
        End Using
        ' closes the window, and any message box left open, so the program always ends
        For i As Integer = 1 To 40
            Dim Open() As Form = Application.OpenForms.Cast(Of Form)().ToArray()
            If Open.Length = 0 Then Exit For
            For Each F As Form In Open.Reverse()
                Try
                    F.BeginInvoke(New Action(AddressOf F.Close))
                Catch ex As Exception
                End Try
            Next
            Thread.Sleep(500)
        Next
    End Sub

    Private Shared Function WaitForm(Match As Func(Of Form, Boolean)) As Form
        For i As Integer = 1 To 300
            For Each F As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                If Match(F) Then Thread.Sleep(300) : Return F
            Next
            Thread.Sleep(100)
        Next
        Throw New TimeoutException("window not shown")
    End Function

    ''' <summary>Waits for a message box, returns its text and closes it.</summary>
    Private Shared Function CloseMessageBox() As String
        Dim Box As Form = WaitForm(Function(f) f.GetType().Name = "MessageBoxForm")
        Dim Text As String = CStr(Box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Box))
        Box.Invoke(New Action(AddressOf Box.Close))
        Return Text
    End Function

    Private Shared Function UI(Of T)(Main As Form, Fn As Func(Of T)) As T
        Return CType(Main.Invoke(Fn), T)
    End Function

    Private Shared Sub UIDo(Main As Form, Act As Action)
        Main.Invoke(Act)
    End Sub

    Private Shared Function Ctl(Main As Form, Name As String) As Control
        Return Main.Controls.Find(Name, True)(0)
    End Function

    Private Shared Sub Click(Main As Form, Name As String)
        Dim B As Button = Ctl(Main, Name)
        Main.BeginInvoke(New Action(AddressOf B.PerformClick))
    End Sub

    Private Shared Function Rows(Main As Form) As ListViewItem()
        Dim List As ListView = Ctl(Main, "lvwProducts")
        Return UI(Main, Function() List.Items.Cast(Of ListViewItem)().ToArray())
    End Function

    Private Shared Function Field(Main As Form, Name As String) As Object
        Return Main.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Main)
    End Function

#End Region

#Region "Jobs (window states a user sees)"

    Private Shared Sub StartWithVersion(Main As Form)
        Dim V As Version = Main.GetType().Assembly.GetName().Version
        Assert.Equal("VALRETIA SE Tools License manager -  V " & V.Major & "." & V.Minor & "." & V.Build, UI(Main, Function() Main.Text))
        Assert.Equal("Computer: " & Environment.MachineName & ", installed Solid Edge version: 107", Ctl(Main, "labInstalledSEVersion").Text)
        Assert.Equal(BinDir & "\Preferences", Ctl(Main, "txtGlobalPref").Text)
        Assert.Equal("License type: no licenses", Ctl(Main, "labLicType").Text)
        Dim Licensed = Rows(Main).Where(Function(r) r.Tag < 100).ToArray()
        Assert.True(Licensed.Length >= 3, "plug-ins listed: " & Licensed.Length)
        Assert.All(Licensed, Sub(r)
                                 Assert.Equal(Color.Gray.Name, r.ForeColor.Name)
                                 Assert.Equal(Color.Wheat, r.BackColor)
                                 Assert.False(r.Checked)
                             End Sub)
        ' a tick on a gray row is undone
        UIDo(Main, Sub() Licensed(0).Checked = True)
        Assert.False(UI(Main, Function() Licensed(0).Checked))
        Assert.False(Ctl(Main, "btnSave").Enabled)
        Assert.True(Ctl(Main, "btnOpenFile").Enabled)
    End Sub

    Private Shared Sub StartWithoutVersion(Main As Form)
        Dim Label As Control = Ctl(Main, "labInstalledSEVersion")
        Assert.Equal("Computer: " & Environment.MachineName & ", installed Solid Edge version unknown", Label.Text)
        Assert.Equal(Color.DarkRed, Label.ForeColor)
        Assert.False(Ctl(Main, "btnOpenFile").Enabled)
        Assert.Empty(Rows(Main))
    End Sub

    Private Shared Sub OpenLicenseFile(Main As Form)
        Dim LicFile As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "tools.lic")
        File.WriteAllLines(LicFile, {"; licence file", "AAAA", "1"})
        ' what the Open File dialog's OK does with the chosen file
        Dim Open As MethodInfo = Main.GetType().GetMethod("OpenLicenseFile", BindingFlags.NonPublic Or BindingFlags.Instance)
        UIDo(Main, Sub() Open.Invoke(Main, {LicFile}))
        Assert.Equal("Error in the license file", Ctl(Main, "gboxLicenses").Text)
        Dim Shown = Rows(Main)
        Assert.Single(Shown)
        Assert.StartsWith("Wrong Solid Edge version", Shown(0).Text)
        Assert.False(Ctl(Main, "btnSave").Enabled)
        Assert.True(Ctl(Main, "btnReread").Enabled)
    End Sub

    Private Shared Sub ChoosePreferencePath(Main As Form)
        Dim Chosen As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "prefs")
        Directory.CreateDirectory(Chosen)
        ' the folder dialog opens at the current path: the user has gone to Chosen and clicks OK
        Main.GetType().GetField("GlobalPreferencePath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Main, Chosen)
        Click(Main, "btnPreferencePath")
        Dim Dialog As FolderBrowserDialog = Field(Main, "_FolderBrowserDialog")
        Dim DialogForm As Form = WaitForm(Function(f) f Is GetType(FolderBrowserDialog).GetField("form", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialog) AndAlso f.Visible)
        Dim Ok As Button = GetType(FolderBrowserDialog).GetField("okButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialog)
        DialogForm.Invoke(New Action(AddressOf Ok.PerformClick))
        For i As Integer = 1 To 50
            If Ctl(Main, "txtGlobalPref").Text = Chosen Then Exit For
            Thread.Sleep(100)
        Next
        Assert.Equal(Chosen, Ctl(Main, "txtGlobalPref").Text)
    End Sub

    Private Shared Sub ResetPreferencePath(Main As Form)
        Assert.Equal(Path.Combine(Environment.GetEnvironmentVariable("HOME"), "prefs"), Ctl(Main, "txtGlobalPref").Text)
        UIDo(Main, Sub() DirectCast(Ctl(Main, "BtnPrefReset"), Button).PerformClick())
        Assert.Equal(BinDir & "\Preferences", Ctl(Main, "txtGlobalPref").Text)
    End Sub

    Private Shared Sub Info(Main As Form)
        Click(Main, "btnInfo")
        Dim AllTools() As String = CloseMessageBox().Split({vbNewLine}, StringSplitOptions.None)
        Assert.Equal("Tools in " & BinDir & "\Tools:", AllTools(0))
        Assert.Equal(Rows(Main).Length, AllTools.Count(Function(l) l.Contains(vbTab)))
        Assert.Contains(AllTools, Function(l) l.StartsWith("Licensing.Tests" & vbTab & "Free test tool" & vbTab & "FreeTest" & vbTab & "0" & vbTab & "en-US" & vbTab & "Lic"))

        Dim Free As ListViewItem = Rows(Main).Single(Function(r) r.Tag = 100)
        UIDo(Main, Sub() Free.Selected = True)
        Click(Main, "btnInfo")
        Dim OneTool As String = CloseMessageBox()
        For Each Line As String In {"Tool: Licensing.Tests", "Name: Free test tool", "Short name: FreeTest", "ID: 100", "1 commands:",
                                    "Command 0", "  Text: Test command", "  Status bar: Test status text", "  Group: Tests"}
            Assert.Contains(Line & vbNewLine, OneTool & vbNewLine)
        Next
    End Sub

    Private Shared Sub SwitchLanguage(Main As Form)
        Dim Menu As ToolStripMenuItem = DirectCast(Ctl(Main, "MenuStrip1"), MenuStrip).Items(0)
        Assert.Equal("Language", UI(Main, Function() Menu.Text))
        Dim German As ToolStripItem = UI(Main, Function() Menu.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Deutsch"))
        Dim NamesBefore = Rows(Main).Select(Function(r) r.Text).ToArray()
        UIDo(Main, Sub() German.PerformClick())
        Assert.Equal("Sprache", UI(Main, Function() Menu.Text))
        Assert.True(UI(Main, Function() DirectCast(Menu.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Deutsch"), ToolStripMenuItem).Checked))
        Assert.Equal("Abbrechen", Ctl(Main, "btnAbbrechen").Text)
        Assert.Equal("Lizenzen auf diesem Computer", Ctl(Main, "gboxLicenses").Text)
        Assert.Equal("Lizenztyp: keine Lizenzen", Ctl(Main, "labLicType").Text)
        Assert.Contains("Freies Testtool", Rows(Main).Select(Function(r) r.Text))
        Assert.NotEqual(NamesBefore, Rows(Main).Select(Function(r) r.Text).ToArray())
    End Sub

    Private Shared Sub Cancel(Main As Form)
        Click(Main, "btnAbbrechen")
        For i As Integer = 1 To 50
            If AppDomain.CurrentDomain.GetData("EndApp") IsNot Nothing Then Exit For
            Thread.Sleep(100)
        Next
        Assert.NotNull(AppDomain.CurrentDomain.GetData("EndApp"))
        AppDomain.CurrentDomain.SetData("EndApp", Nothing)

        ' a tick on the free tool enables Save; Cancel then asks first
        Dim Free As ListViewItem = Rows(Main).Single(Function(r) r.Tag = 100)
        UIDo(Main, Sub() Free.Checked = Not Free.Checked)
        Assert.True(Ctl(Main, "btnSave").Enabled)
        Click(Main, "btnAbbrechen")
        Assert.Equal("Save the changes?", CloseMessageBox())
        Thread.Sleep(300)
        Assert.NotNull(AppDomain.CurrentDomain.GetData("EndApp"))
    End Sub

#End Region

    <Fact>
    Public Sub Start_WithVersion_ListsToolsNotLicensed()
        AssertOK(RunLicensing(NameOf(StartWithVersion), "107", Home))
    End Sub

    <Fact>
    Public Sub Start_WithoutVersion_UnknownAndNoOpenFile()
        AssertOK(RunLicensing(NameOf(StartWithoutVersion), Nothing, Home))
    End Sub

    <Fact>
    Public Sub OpenFile_LicenceFileRefused()
        AssertOK(RunLicensing(NameOf(OpenLicenseFile), "107", Home))
    End Sub

    <Fact>
    Public Sub PreferencePath_ChosenThenReset_ReadBackByUtility()
        AssertOK(RunLicensing(NameOf(ChoosePreferencePath), "107", Home))
        Assert.Contains("Global Path: " & Path.Combine(Home, "prefs"), RunUtility(Home, "-q"))
        AssertOK(RunLicensing(NameOf(ResetPreferencePath), "107", Home))
        Assert.Contains("Global Path: ?", RunUtility(Home, "-q"))
    End Sub

    <Fact>
    Public Sub Info_AllToolsThenOneTool()
        AssertOK(RunLicensing(NameOf(Info), "107", Home))
    End Sub

    <Fact>
    Public Sub LanguageMenu_SwitchesTextsAndToolNames()
        AssertOK(RunLicensing(NameOf(SwitchLanguage), "107", Home))
    End Sub

    <Fact>
    Public Sub Cancel_Closes_AsksWhenSaveEnabled()
        AssertOK(RunLicensing(NameOf(Cancel), "107", Home))
    End Sub

End Class
