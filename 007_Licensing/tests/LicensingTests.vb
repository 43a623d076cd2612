Imports HarmonyLib

''' <summary>
''' Starts Licensing.exe as a user does (My.Application opens frmMain), each run in an AppDomain of
''' its own whose entry assembly it is, so it finds Languages, Tools and Preferences beside itself.
''' A background thread drives the window, doing every look and click on the window's own thread with a
''' deadline; each job returns "OK" or what went wrong, and the program is always closed. Settings go to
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
        ' the program runs on a thread of its own, so a window left open fails the test instead of hanging it
        Dim Failure As Exception = Nothing
        Dim Runner As New Thread(Sub()
            Try
                Domain.DoCallBack(AddressOf Arm)
                Domain.ExecuteAssembly(Path.Combine(BinDir, "Licensing.exe"))
            Catch ex As Exception
                Failure = ex
            End Try
        End Sub) With {.IsBackground = True}
        Runner.SetApartmentState(ApartmentState.STA)
        Runner.Start()
        If Not Runner.Join(120000) Then Return "program did not end within 2 minutes; driver: " & CStr(Domain.GetData("Result"))
        If Failure IsNot Nothing Then Return "program failed: " & Failure.ToString()
        Dim Early As Boolean = Domain.GetData("Result") Is Nothing
        WaitFor(Function() Domain.GetData("Result") IsNot Nothing, 200)
        Dim Result As String = CStr(Domain.GetData("Result"))
        Try
            AppDomain.Unload(Domain)
        Catch ex As CannotUnloadAppDomainException
        End Try
        Return If(Early, "program ended before the driver finished: " & Result, Result)
    End Function

    ''' <summary>The licence utility, as the user runs it after the window (reads the same settings).</summary>
    Private Shared Function RunUtility(Home As String, Args As String) As String
        Dim Psi As New Diagnostics.ProcessStartInfo("mono", """" & Path.Combine(BinDir, "LicenseCommandVB.exe") & """ " & Args) With {
            .UseShellExecute = False, .RedirectStandardOutput = True}
        Psi.EnvironmentVariables("HOME") = Home
        Psi.EnvironmentVariables("VALRETIA_SE_VERSION") = "107"
        Psi.EnvironmentVariables("LANG") = "en_US.UTF-8"
        Using P As Diagnostics.Process = Diagnostics.Process.Start(Psi)
            Dim Output As Tasks.Task(Of String) = P.StandardOutput.ReadToEndAsync()
            If Not P.WaitForExit(60000) Then P.Kill() : Return "utility did not end within 60 s"
            Return Output.Result
        End Using
    End Function

    Private Shared Sub WaitFor(Cond As Func(Of Boolean), Optional Tries As Integer = 50)
        For i As Integer = 1 To Tries
            If Cond() Then Exit Sub
            Thread.Sleep(100)
        Next
    End Sub

#Region "Driver (runs in the program's AppDomain)"

    ''' <summary>The program's main window, noted by its Load; all calls into the window go through it.</summary>
    Private Shared Main As Form
    ''' <summary>Message boxes already answered.</summary>
    Private Shared ReadOnly Handled As New List(Of Form)

    Private Shared Sub Arm()
        ' Mono reads HOME once a process; the registry of this run goes to the HOME set for it
        GetType(Object).Assembly.GetType("Microsoft.Win32.KeyHandler").GetField("user_store", BindingFlags.NonPublic Or BindingFlags.Static) _
            .SetValue(Nothing, Path.Combine(Environment.GetEnvironmentVariable("HOME"), ".mono", "registry"))
        SEAddinToolInfo.SetLanguage("en-US")
        Dim H As New Harmony("licensing.tests")
        H.Patch(GetType(CompilerServices.ProjectData).GetMethod("EndApp"),
                prefix:=New HarmonyMethod(GetType(LicensingTests).GetMethod("EndAppPrefix", BindingFlags.NonPublic Or BindingFlags.Static)))
        H.Patch(GetType(Form).GetMethod("OnLoad", BindingFlags.NonPublic Or BindingFlags.Instance),
                postfix:=New HarmonyMethod(GetType(LicensingTests).GetMethod("OnLoadPostfix", BindingFlags.NonPublic Or BindingFlags.Static)))
        Dim T As New Thread(AddressOf Drive) With {.IsBackground = True}
        T.Start()
    End Sub

    ''' <summary>End in the program: noted instead of ending the test process.</summary>
    Private Shared Function EndAppPrefix() As Boolean
        AppDomain.CurrentDomain.SetData("EndApp", True)
        Return False
    End Function

    Private Shared Sub OnLoadPostfix(__instance As Form)
        If Main Is Nothing AndAlso __instance.Name = "frmMain" Then Main = __instance
    End Sub

    Private Shared Sub Drive()
        Dim Result As String
        Try
            WaitFor(Function() Main IsNot Nothing, 300)
            If Main Is Nothing Then Throw New TimeoutException("frmMain not loaded")
            WaitShown(Function(f) f Is Main)
            Thread.Sleep(300)
            Dim Job As MethodInfo = GetType(LicensingTests).GetMethod(CStr(AppDomain.CurrentDomain.GetData("Job")), BindingFlags.NonPublic Or BindingFlags.Static)
            Job.Invoke(Nothing, {Main})
            Result = "OK"
        Catch ex As Exception
            Result = If(ex.InnerException, ex).ToString()
        End Try
        ' Mono writes its registry out when the process ends; this AppDomain ends before that
        Using Key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\VALRETIA\SE Tools\Version 107")
            If Key IsNot Nothing Then Key.Flush()
        End Using
        AppDomain.CurrentDomain.SetData("Result", Result)
        ' closes the top window (a message box by its last button) until none is left, so the program always ends
        For i As Integer = 1 To 60
            Try
                If UI(AddressOf CloseTopWindow) Then Exit For
            Catch ex As Exception
                Exit For ' the window no longer answers: the program has ended
            End Try
            Thread.Sleep(300)
        Next
    End Sub

    Private Shared Function CloseTopWindow() As Boolean
        Dim Open() As Form = Application.OpenForms.Cast(Of Form)().ToArray()
        If Open.Length = 0 Then Return True
        If Open.Last().GetType().Name = "MessageBoxForm" Then AnswerBox(Open.Last())
        If Open.Last().Visible Then Open.Last().Close()
        Return False
    End Function

    ''' <summary>Runs Fn on the program's UI thread and hands back its result or failure; never waits more than 15 s.</summary>
    Private Shared Function UI(Of T)(Fn As Func(Of T)) As T
        Dim Value As T, Failure As Exception = Nothing
        Dim R As IAsyncResult = Main.BeginInvoke(New Action(Sub()
            Try
                Value = Fn()
            Catch ex As Exception
                Failure = ex
            End Try
        End Sub))
        If Not R.AsyncWaitHandle.WaitOne(15000) Then Throw New TimeoutException("the program's window does not answer")
        If Failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Failure).Throw()
        Return Value
    End Function

    Private Shared Sub UIDo(Act As Action)
        UI(Function()
            Act()
            Return True
        End Function)
    End Sub

    ''' <summary>Waits for a shown window (looked for on the UI thread).</summary>
    Private Shared Function WaitShown(Match As Func(Of Form, Boolean)) As Form
        Dim Found As Form = Nothing
        WaitFor(Function()
            Found = UI(Function() Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Visible AndAlso Match(f)))
            Return Found IsNot Nothing
        End Function, 300)
        If Found Is Nothing Then Throw New TimeoutException("window not shown")
        Return Found
    End Function

    ''' <summary>Waits for a new message box, returns its text and answers it by its last button (OK, or No).</summary>
    Private Shared Function CloseMessageBox() As String
        Dim Box As Form = WaitShown(Function(f) f.GetType().Name = "MessageBoxForm" AndAlso Not Handled.Contains(f))
        Handled.Add(Box)
        Return UI(Function()
            Dim Text As String = CStr(Field(Box, "msgbox_text"))
            AnswerBox(Box)
            Return Text
        End Function)
    End Function

    Private Shared Sub AnswerBox(Box As Form)
        DirectCast(Field(Box, "buttons"), Button()).Last(Function(b) b IsNot Nothing).PerformClick()
    End Sub

    ''' <summary>A control of the window (call on the UI thread).</summary>
    Private Shared Function Ctl(Main As Form, Name As String) As Control
        Return Main.Controls.Find(Name, True)(0)
    End Function

    ''' <summary>A text of the window, read on the UI thread.</summary>
    Private Shared Function Txt(Name As String) As String
        Return UI(Function() Ctl(Main, Name).Text)
    End Function

    Private Shared Sub Click(Main As Form, Name As String)
        Dim B As Button = UI(Function() Ctl(Main, Name))
        Main.BeginInvoke(New Action(AddressOf B.PerformClick))
    End Sub

    Private Shared Function Rows(Main As Form) As ListViewItem()
        Return DirectCast(Ctl(Main, "lvwProducts"), ListView).Items.Cast(Of ListViewItem)().ToArray()
    End Function

    Private Shared Function Field(Owner As Object, Name As String) As Object
        Return Owner.GetType().GetField(Name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Owner)
    End Function

#End Region

#Region "Jobs (window states a user sees; checks on the UI thread)"

    Private Shared Sub StartWithVersion(Main As Form)
        Dim V As Version = Main.GetType().Assembly.GetName().Version
        Dim Licensed() As ListViewItem = Nothing
        UIDo(Sub()
            Assert.Equal("VALRETIA SE Tools License manager -  V " & V.Major & "." & V.Minor & "." & V.Build, Main.Text)
            Assert.Equal("Computer: " & Environment.MachineName & ", installed Solid Edge version: 107", Ctl(Main, "labInstalledSEVersion").Text)
            Assert.Equal(BinDir & "\Preferences", Ctl(Main, "txtGlobalPref").Text)
            Assert.Equal("License type: no licenses", Ctl(Main, "labLicType").Text)
            Licensed = Rows(Main).Where(Function(r) r.Tag < 100).ToArray()
            Assert.True(Licensed.Length >= 3, "plug-ins listed: " & Licensed.Length)
            Assert.All(Licensed, Sub(r)
                Assert.Equal(Color.Gray.Name, r.ForeColor.Name)
                Assert.Equal(Color.Wheat, r.BackColor)
                Assert.False(r.Checked)
            End Sub)
            ' a tick on a gray row is undone
            Licensed(0).Checked = True
        End Sub)
        UIDo(Sub()
            Assert.False(Licensed(0).Checked)
            Assert.False(Ctl(Main, "btnSave").Enabled)
            Assert.True(Ctl(Main, "btnOpenFile").Enabled)
        End Sub)
    End Sub

    Private Shared Sub StartWithoutVersion(Main As Form)
        UIDo(Sub()
            Dim Label As Control = Ctl(Main, "labInstalledSEVersion")
            Assert.Equal("Computer: " & Environment.MachineName & ", installed Solid Edge version unknown", Label.Text)
            Assert.Equal(Color.DarkRed, Label.ForeColor)
            Assert.False(Ctl(Main, "btnOpenFile").Enabled)
            Assert.Empty(Rows(Main))
        End Sub)
    End Sub

    Private Shared Sub OpenLicenseFile(Main As Form)
        Dim LicFile As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "tools.lic")
        File.WriteAllLines(LicFile, {"; licence file", "AAAA", "1"})
        ' what the Open File dialog's OK does with the chosen file
        Dim Open As MethodInfo = Main.GetType().GetMethod("OpenLicenseFile", BindingFlags.NonPublic Or BindingFlags.Instance)
        UIDo(Sub() Open.Invoke(Main, {LicFile}))
        UIDo(Sub()
            Assert.Equal("Error in the license file", Ctl(Main, "gboxLicenses").Text)
            Dim Shown = Rows(Main)
            Assert.Single(Shown)
            Assert.StartsWith("Wrong Solid Edge version", Shown(0).Text)
            Assert.False(Ctl(Main, "btnSave").Enabled)
            Assert.True(Ctl(Main, "btnReread").Enabled)
        End Sub)
    End Sub

    Private Shared Sub ChoosePreferencePath(Main As Form)
        Dim Chosen As String = Path.Combine(Environment.GetEnvironmentVariable("HOME"), "prefs")
        Directory.CreateDirectory(Chosen)
        ' the folder dialog opens at the current path: the user has gone to Chosen and clicks OK
        UIDo(Sub() Main.GetType().GetField("GlobalPreferencePath", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Main, Chosen))
        Click(Main, "btnPreferencePath")
        Dim Dialog As FolderBrowserDialog = UI(Function() Field(Main, "_FolderBrowserDialog"))
        WaitShown(Function(f) f Is Field(Dialog, "form"))
        UIDo(Sub() DirectCast(Field(Dialog, "okButton"), Button).PerformClick())
        WaitFor(Function() Txt("txtGlobalPref") = Chosen)
        Assert.Equal(Chosen, Txt("txtGlobalPref"))
    End Sub

    Private Shared Sub ResetPreferencePath(Main As Form)
        Assert.Equal(Path.Combine(Environment.GetEnvironmentVariable("HOME"), "prefs"), Txt("txtGlobalPref"))
        UIDo(Sub() DirectCast(Ctl(Main, "BtnPrefReset"), Button).PerformClick())
        Assert.Equal(BinDir & "\Preferences", Txt("txtGlobalPref"))
    End Sub

    Private Shared Sub Info(Main As Form)
        Click(Main, "btnInfo")
        Dim AllTools() As String = CloseMessageBox().Split({vbNewLine}, StringSplitOptions.None)
        UIDo(Sub()
            Assert.Equal("Tools in " & BinDir & "\Tools:", AllTools(0))
            Assert.Equal(Rows(Main).Length, AllTools.Count(Function(l) l.Contains(vbTab)))
            Assert.Contains(AllTools, Function(l) l.StartsWith("Licensing.Tests" & vbTab & "Free test tool" & vbTab & "FreeTest" & vbTab & "0" & vbTab & "en-US" & vbTab & "Lic"))
            Rows(Main).Single(Function(r) r.Tag = 100).Selected = True
        End Sub)
        Click(Main, "btnInfo")
        Dim OneTool As String = CloseMessageBox()
        For Each Line As String In {"Tool: Licensing.Tests", "Name: Free test tool", "Short name: FreeTest", "ID: 100", "1 commands:",
                                    "Command 0", "  Text: Test command", "  Status bar: Test status text", "  Group: Tests"}
            Assert.Contains(Line & vbNewLine, OneTool & vbNewLine)
        Next
    End Sub

    Private Shared Sub SwitchLanguage(Main As Form)
        Dim Menu As ToolStripMenuItem = UI(Function() DirectCast(Ctl(Main, "MenuStrip1"), MenuStrip).Items(0))
        Dim NamesBefore() As String = Nothing
        UIDo(Sub()
            Assert.Equal("Language", Menu.Text)
            NamesBefore = Rows(Main).Select(Function(r) r.Text).ToArray()
            Menu.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Deutsch").PerformClick()
        End Sub)
        UIDo(Sub()
            Assert.Equal("Sprache", Menu.Text)
            Assert.True(DirectCast(Menu.DropDownItems.Cast(Of ToolStripItem)().Single(Function(i) i.Text = "Deutsch"), ToolStripMenuItem).Checked)
            Assert.Equal("Abbrechen", Ctl(Main, "btnAbbrechen").Text)
            Assert.Equal("Lizenzen auf diesem Computer", Ctl(Main, "gboxLicenses").Text)
            Assert.Equal("Lizenztyp: keine Lizenzen", Ctl(Main, "labLicType").Text)
            Assert.Contains("Freies Testtool", Rows(Main).Select(Function(r) r.Text))
            Assert.NotEqual(NamesBefore, Rows(Main).Select(Function(r) r.Text).ToArray())
        End Sub)
    End Sub

    Private Shared Sub Cancel(Main As Form)
        Click(Main, "btnAbbrechen")
        WaitFor(Function() AppDomain.CurrentDomain.GetData("EndApp") IsNot Nothing)
        Assert.NotNull(AppDomain.CurrentDomain.GetData("EndApp"))
        AppDomain.CurrentDomain.SetData("EndApp", Nothing)

        ' a tick on the free tool enables Save; Cancel then asks first
        UIDo(Sub()
            Dim Free As ListViewItem = Rows(Main).Single(Function(r) r.Tag = 100)
            Free.Checked = Not Free.Checked
        End Sub)
        Assert.True(UI(Function() Ctl(Main, "btnSave").Enabled))
        Click(Main, "btnAbbrechen")
        Assert.Equal("Save the changes?", CloseMessageBox())
        WaitFor(Function() AppDomain.CurrentDomain.GetData("EndApp") IsNot Nothing)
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
