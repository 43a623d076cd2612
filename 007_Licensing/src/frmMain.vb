' Manages add-in tool licenses and on/off switches in a single Windows form. Loading reads the
' installed CAD version, the UI language, the registry licenses and the tool folder, then fills a
' checked list. A license file can replace the registry licenses in that list. Saving writes the
' licenses and the checkbox states back through the license and tool-info classes. The flag
' m_WaitForUserChanges is cleared around every programmatic refill, so that only real user clicks
' enable Save and Reread. The two license flags record whether the list shows file licenses or
' registry licenses, and StoreNewLicenses branches on them.
Imports System.IO
Imports Microsoft.Win32
Imports VALRETIATool.VALRETIAToolInterfaces
Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIA.Framework.Text

Public Class frmMain

    Private Const PROG_TITLE As String = "VALRETIA SE Tools License manager"
    'errorhandling for NLS
    Private MyNLS As NLS
    Private NLSErr As Integer
    Private LastOpenDir As String
    Private GlobalPreferencePath As String
    Private DefaultGlobalPreferencesPath As String

    'The various License declarations
    Private m_CurrentSEVersion As Integer
    Private m_FileSEVersion As Integer
    ''' <summary>
    ''' Tools found in the Tools folder, keyed by tool index. Indices of 100 and above are free
    ''' tools that need no license; lower indices match license slots.
    ''' </summary>
    Private m_Tools As SEAddinTools
    ''' <summary>
    ''' Licenses read from the registry for the current version. They are refreshed by
    ''' RereadFromRegistry.
    ''' </summary>
    Private m_ComputerLics As VALRETIATools_Licenses
    ''' <summary>
    ''' Licenses decoded from the last opened license file. The object is created once and reused
    ''' for later files.
    ''' </summary>
    Private m_FileLics As VALRETIATools_Licenses
    ''' <summary>
    ''' Set only when a license file evaluated successfully. StoreNewLicenses then saves the file
    ''' licenses before the checkbox states.
    ''' </summary>
    Private m_IsFileLicenses As Boolean
    Private m_IsRegLicenses As Boolean
    ''' <summary>
    ''' False while the form fills the list itself, so ItemChecked events raised by setting Checked
    ''' do not mark the form as changed.
    ''' </summary>
    Private m_WaitForUserChanges As Boolean
    Private LangToolStripItems As List(Of ToolStripMenuItem)

    Const USER_ROOT As String = "HKEY_CURRENT_USER"
    Const REG_KEY_USER_TOOLS_BASE As String = "HKEY_CURRENT_USER\Software\VALRETIA\SE Tools"
    Const REG_VAL_LICFILEPATH As String = "LastUsedLicPath"

    ''' <summary>
    ''' Order matters: the language object must exist before GetCurrentSEVersion, because that
    ''' method writes a localised label. The version is needed to find the global preference path.
    ''' </summary>
    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim TempString As String = ""

        Dim StartLang As String = Globalization.CultureInfo.CurrentUICulture.Name
        Dim LangSource As String = ""
        Dim ConfirmFolder As Boolean
        Dim KeptPath As String = ""

        ' The culture name assigned above is replaced by the language stored for the tool family.
        ' LangSource receives where that language came from.
        StartLang = SEAddinToolInfo.GetLanguage(LangSource)
        MyNLS = New NLS
        MyNLS.AppName = My.Application.Info.AssemblyName
        MyNLS.LangFilePath = My.Application.Info.DirectoryPath & "\Languages"
        MyNLS.Language = StartLang
        ' A language file error is only reported. The NLS object then serves its default texts.
        If MyNLS.LastError <> "" Then MsgBox("Error while loading texts: " & vbNewLine & MyNLS.LastError & vbNewLine & vbNewLine & "using default Language", MsgBoxStyle.Exclamation)

        m_CurrentSEVersion = GetCurrentSEVersion()

        DefaultGlobalPreferencesPath = My.Application.Info.DirectoryPath & "\Preferences"
        ' Asks for the preference folder stored for this version, with the application's
        ' Preferences folder as the default. KeptPath and ConfirmFolder are filled by the call but
        ' not used here.
        GlobalPreferencePath = SEAddinToolInfo.GetGlobalPath(m_CurrentSEVersion, _
                                                             DefaultGlobalPreferencesPath, _
                                                             KeptPath, ConfirmFolder)
        txtGlobalPref.Text = GlobalPreferencePath

        ' CStr turns a missing key (Nothing) into "", so a missing key and an empty value both
        ' fall back to the user's Documents folder.
        LastOpenDir = CStr(Registry.GetValue(REG_KEY_USER_TOOLS_BASE, REG_VAL_LICFILEPATH, ""))
        If LastOpenDir = "" Then
            LastOpenDir = My.Computer.FileSystem.SpecialDirectories.MyDocuments
        End If
        'Language initialisieren

        TempString = MyNLS.GetNLString("MainForm.Title", NLSErr)
        ' A missing title text falls back to the built-in English title.
        If NLSErr > 0 Then TempString = PROG_TITLE
        Me.Text = TempString & " -  V " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build

        m_IsFileLicenses = False
        m_IsRegLicenses = False
        m_WaitForUserChanges = False

        ' InitForm and FillForm run with change tracking off, so the initial checkbox states do
        ' not enable Save.
        InitForm()
        FillForm()

        m_WaitForUserChanges = True

    End Sub

    ''' <summary>
    ''' Loads a chosen license file into the list and remembers its folder in the user registry for
    ''' the next start.
    ''' </summary>
    Private Sub OpenFile_Click(ByVal sender As Object, _
                                ByVal e As EventArgs) _
                             Handles btnOpenFile.Click

        OpenFileDialog.FileName = ""
        OpenFileDialog.Title = MyNLS.GetNLString("MainForm.FileDialogTitle", NLSErr)
        OpenFileDialog.InitialDirectory = LastOpenDir

        Select Case OpenFileDialog.ShowDialog()

            Case Windows.Forms.DialogResult.Cancel

            Case Windows.Forms.DialogResult.OK
                txtInputFile.Text = OpenFileDialog.FileName
                OpenLicenseFile(OpenFileDialog.FileName)
                ' Focus moves to Save, since a successfully read file has already enabled it.
                btnSave.Focus()
                ' Stores the parent folder of the file, not the file itself. It is read back into
                ' LastOpenDir only at the next start.
                Registry.SetValue(REG_KEY_USER_TOOLS_BASE, REG_VAL_LICFILEPATH, System.IO.Directory.GetParent(OpenFileDialog.FileName).FullName)


        End Select
    End Sub

    ''' <summary>
    ''' Lets the user pick another global preference folder and stores it at once for the current
    ''' version.
    ''' </summary>
    Private Sub btnPreferencePath_Click(sender As Object, e As EventArgs) Handles btnPreferencePath.Click

        FolderBrowserDialog.Reset()
        FolderBrowserDialog.SelectedPath = GlobalPreferencePath
        FolderBrowserDialog.Description = MyNLS.GetNLString("MainForm.FolderDialogTitle", NLSErr)

        Select Case FolderBrowserDialog.ShowDialog()

            Case Windows.Forms.DialogResult.Cancel

            Case Windows.Forms.DialogResult.OK
                txtGlobalPref.Text = FolderBrowserDialog.SelectedPath
                SEAddinToolInfo.SetGlobalPath(m_CurrentSEVersion, FolderBrowserDialog.SelectedPath)

        End Select

    End Sub

    ''' <summary>
    ''' Shows the built-in default folder and stores an empty path for the current version.
    ''' </summary>
    Private Sub BtnPrefReset_Click(sender As Object, e As EventArgs) Handles BtnPrefReset.Click
        txtGlobalPref.Text = DefaultGlobalPreferencesPath
        SEAddinToolInfo.SetGlobalPath(m_CurrentSEVersion, "")
    End Sub

    ''' <summary>
    ''' Discards file licenses and unsaved checkbox changes by reloading everything from the
    ''' registry.
    ''' </summary>
    Private Sub ButtonReread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                    Handles btnReread.Click
        RereadFromRegistry()

    End Sub

    ''' <summary>
    ''' Close button. An enabled Save button is taken as the sign of unsaved changes, so the user is
    ''' asked before the program ends. The End statement then terminates the application whatever
    ''' the save result.
    ''' </summary>
    Private Sub ButtonAbbrechen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs _
                                       ) Handles btnAbbrechen.Click
        Dim result As Boolean
        Dim mbResult As MsgBoxResult

        If btnSave.Enabled Then
            mbResult = MsgBox(MyNLS.GetNLString("Save.AskSave", NLSErr), MsgBoxStyle.YesNo + MsgBoxStyle.Question)

            If mbResult = MsgBoxResult.Yes Then
                ' A False result is reported as missing administrator rights, because writing
                ' licenses is the usual failing step.
                result = StoreNewLicenses()
                If Not result Then MsgBox(MyNLS.GetNLString("Errors.SaveNoAdmin", NLSErr), MsgBoxStyle.Exclamation)
            End If
            End
        Else
            End
        End If

    End Sub

    ''' <summary>
    ''' Saves, then reloads from the registry so the list shows what was actually stored. The reload
    ''' also resets both buttons according to the stored licenses.
    ''' </summary>
    Private Sub ButtonSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                                    Handles btnSave.Click
        Dim result As Boolean

        result = StoreNewLicenses()
        RereadFromRegistry()
        If Not result Then
            MsgBox(MyNLS.GetNLString("Errors.SaveNoAdmin", NLSErr), MsgBoxStyle.Exclamation)
        Else
            ' The buttons are cleared only on success. After a failure, RereadFromRegistry has
            ' already set them from the registry state.
            btnReread.Enabled = False
            btnSave.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Decides whether a checkbox click counts as a change. Gray items are licensed-range tools
    ''' without a license for the current version, and their ticks are undone at once. Free tools
    ''' (Tag 100 or more) always enable Save. Licensed tools enable Save and Reread only while their
    ''' list position is below the loaded license count.
    ''' </summary>
    Private Sub lvwProducts_ItemChecked(ByVal sender As System.Object, _
            ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvwProducts.ItemChecked
        Dim newColor As System.Drawing.Color
        Dim ex As Exception

        ' Ignored while the form fills the list, because setting Checked there raises this event
        ' too.
        If m_WaitForUserChanges Then
            newColor = e.Item.ForeColor
            ' Colors are compared by name, so only the named Gray set in DisplayLicenseModel
            ' matches.
            If Not newColor.Name = Color.Gray.Name Then
                If e.Item.Tag >= 100 Then
                    btnSave.Enabled = True
                Else
                    If m_IsFileLicenses Then
                        ' The check uses the item's list position, not its license index. Licensed
                        ' entries are added first, so positions below LicenseCount are those
                        ' entries.
                        If e.Item.Index < m_FileLics.LicenseCount Then
                            Try
                                btnSave.Enabled = True
                                btnReread.Enabled = True

                            Catch ex
                            End Try
                        End If

                    Else
                        If m_IsRegLicenses Then
                            If e.Item.Index < m_ComputerLics.LicenseCount Then
                                Try
                                    btnSave.Enabled = True
                                    btnReread.Enabled = True

                                Catch ex
                                End Try
                            End If
                        End If
                    End If

                End If
            Else
                ' Setting Checked here raises this event again. The item is still gray, so the
                ' nested call only repeats the uncheck.
                e.Item.Checked = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' With a list item selected, shows the details and commands of that tool, found through the
    ''' item's Tag. With nothing selected, shows a tab-separated table of all loaded tools.
    ''' </summary>
    Private Sub btnInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInfo.Click
        Dim i As Integer
        Dim j As Int16
        Dim iCmd As Int16
        Dim iToolIndex As Integer
        Dim TxtTmp As String

        If lvwProducts.SelectedItems.Count > 0 Then
            iToolIndex = lvwProducts.SelectedItems(0).Tag
            If m_Tools.ContainsKey(iToolIndex) Then
                TxtTmp = MyNLS.GetNLString("ToolsInfo.ToolInfo", NLSErr, m_Tools.Item(iToolIndex).AssName)
                TxtTmp = TxtTmp & vbNewLine & _
                            MyNLS.GetNLString("ToolsInfo.FileVersion", NLSErr, m_Tools.Item(iToolIndex).VersionString) & vbNewLine & vbNewLine & _
                            MyNLS.GetNLString("ToolsInfo.ToolName", NLSErr, m_Tools.Item(iToolIndex).ToolName) & vbNewLine & _
                            MyNLS.GetNLString("ToolsInfo.ToolInternalName", NLSErr, m_Tools.Item(iToolIndex).ToolShortName) & vbNewLine & _
                            MyNLS.GetNLString("ToolsInfo.ToolDescription", NLSErr, m_Tools.Item(iToolIndex).ToolDescription) & vbNewLine & _
                            MyNLS.GetNLString("ToolsInfo.ToolID", NLSErr, {m_Tools.Item(iToolIndex).ToolIndex.ToString}) & vbNewLine & _
                            MyNLS.GetNLString("ToolsInfo.ToolLanguage", NLSErr, m_Tools.Item(iToolIndex).DefaultLanguage)

                'Initialize Language when requested in call!
                If m_Tools.Item(iToolIndex).Tool.InitializeTool(MyNLS.Language, Nothing) Then
                    j = m_Tools.Item(iToolIndex).Tool.GetCommandCount()
                    TxtTmp = TxtTmp & vbNewLine & vbNewLine & _
                                MyNLS.GetNLString("ToolsInfo.ToolCommands", NLSErr, {j.ToString})


                    ' Commands are numbered from 0. A count of 0 makes the loop run no times.
                    For iCmd = 0 To j - 1

                        TxtTmp = TxtTmp & vbNewLine & vbNewLine & _
                            MyNLS.GetNLString("ToolsInfo.ToolCommand", NLSErr, {iCmd.ToString()})

                        ' The tool object is cast to the interface matching its declared interface
                        ' version. Version 1 adds a status bar text; other versions list only the
                        ' command numbers.
                        If m_Tools.Item(iToolIndex).ToolInterfaceVersion = 0 Then
                            Dim VALRETIATool As Global.VALRETIATool.VALRETIAToolInterfaces.IPBUTool

                            VALRETIATool = m_Tools.Item(iToolIndex).Tool
                            TxtTmp = TxtTmp & vbNewLine & _
                                           MyNLS.GetNLString("ToolsInfo.ToolCommandName", NLSErr, VALRETIATool.GetCommandText(iCmd)) & vbNewLine & _
                                           MyNLS.GetNLString("ToolsInfo.ToolCommandDesc", NLSErr, VALRETIATool.GetCommandDescription(iCmd)) & vbNewLine & _
                                           MyNLS.GetNLString("ToolsInfo.ToolCommandGroup", NLSErr, VALRETIATool.GetCommandGroup(iCmd)) & vbNewLine & _
                                           MyNLS.GetNLString("ToolsInfo.ToolCommandIcon", NLSErr, VALRETIATool.GetCommandIconFile(iCmd)) & vbNewLine & _
                                           MyNLS.GetNLString("ToolsInfo.ToolCommandStyle", NLSErr, VALRETIATool.GetCommandStyle(iCmd).ToString)

                            VALRETIATool = Nothing
                        ElseIf m_Tools.Item(iToolIndex).ToolInterfaceVersion = 1 Then
                            Dim VALRETIAToolI1 As Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUTool

                            VALRETIAToolI1 = m_Tools.Item(iToolIndex).Tool
                            TxtTmp = TxtTmp & vbNewLine & _
                                 MyNLS.GetNLString("ToolsInfo.ToolCommandName", NLSErr, VALRETIAToolI1.GetCommandText(iCmd)) & vbNewLine & _
                                 MyNLS.GetNLString("ToolsInfo.ToolCommandDesc", NLSErr, VALRETIAToolI1.GetCommandDescription(iCmd)) & vbNewLine & _
                                 MyNLS.GetNLString("ToolsInfo.ToolCommandStatusBar", NLSErr, VALRETIAToolI1.GetCommandStatusBar(iCmd)) & vbNewLine & _
                                 MyNLS.GetNLString("ToolsInfo.ToolCommandGroup", NLSErr, VALRETIAToolI1.GetCommandGroup(iCmd)) & vbNewLine & _
                                 MyNLS.GetNLString("ToolsInfo.ToolCommandIcon", NLSErr, VALRETIAToolI1.GetCommandIconFile(iCmd)) & vbNewLine & _
                                 MyNLS.GetNLString("ToolsInfo.ToolCommandStyle", NLSErr, VALRETIAToolI1.GetCommandStyle(iCmd).ToString)

                            VALRETIAToolI1 = Nothing
                        End If

                    Next
                Else
                    TxtTmp = TxtTmp & vbNewLine & vbNewLine & _
                             MyNLS.GetNLString("ToolsInfo.ErrInit", NLSErr)

                End If

                MsgBox(TxtTmp, MsgBoxStyle.Information)
            Else
                TxtTmp = MyNLS.GetNLString("ToolsInfo.ToolNotFound", NLSErr)

                MsgBox(TxtTmp, MsgBoxStyle.Exclamation)
            End If

        Else
            ' The header names the tool folder. Each line then lists assembly, name, short name,
            ' version, language, license mark and version string.
            TxtTmp = MyNLS.GetNLString("ToolsInfo.ToolsInfo", NLSErr, m_Tools.ToolPath) & vbNewLine

            If m_Tools.Count > 0 Then
                For i = 0 To m_Tools.Count - 1
                    TxtTmp = TxtTmp & vbNewLine & m_Tools.Values(i).AssName & vbTab & _
                             m_Tools.Values(i).ToolName & vbTab & _
                             m_Tools.Values(i).ToolShortName & vbTab & _
                             m_Tools.Values(i).ToolSEVersion & vbTab & _
                             m_Tools.Values(i).DefaultLanguage & vbTab & _
                             IIf(m_Tools.Values(i).ToolIndex = 0, "-", "Lic").ToString & vbTab & _
                             m_Tools.Values(i).VersionString
                Next
            Else
                TxtTmp = TxtTmp & vbNewLine & _
                          MyNLS.GetNLString("ToolsInfo.NoTools", NLSErr)

            End If

            MsgBox(TxtTmp, MsgBoxStyle.Information)

        End If
    End Sub

    ''' <summary>
    ''' Menu handler added in InitForm. The item's Tag holds the language code; the form is then
    ''' rebuilt in that language with change tracking off.
    ''' </summary>
    Private Sub ToolStripLang_Click(sender As Object, e As EventArgs)

        MyNLS.Language = DirectCast(sender, System.Windows.Forms.ToolStripMenuItem).Tag.ToString()
        m_WaitForUserChanges = False

        InitForm()
        FillForm()

        m_WaitForUserChanges = True


    End Sub

    ''' <summary>
    ''' Asks the COM install-data component for the installed major version and shows it with the
    ''' computer name. Any failure, such as the component not being registered, leaves the result at
    ''' 0 and shows the "unknown" text instead.
    ''' </summary>
    Private Function GetCurrentSEVersion() As Integer
        Dim SETool As SolidEdgeInstallData_VALRETIA.SEInstallData = Nothing

        Dim SeVers As Integer
        Dim exex As Exception

        SeVers = 0

        Try
            SETool = New SolidEdgeInstallData_VALRETIA.SEInstallDataClass
            SeVers = SETool.GetMajorVersion
            labInstalledSEVersion.Text = MyNLS.GetNLString("MainForm.ComputerInfo", NLSErr, My.Computer.Name, SeVers.ToString)

        Catch exex
            labInstalledSEVersion.Text = MyNLS.GetNLString("MainForm.ComputerInfoSEUnknown", NLSErr, My.Computer.Name)

        End Try

        ' The COM object is released explicitly and not left to garbage collection.
        If Not (SETool Is Nothing) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(SETool)
            SETool = Nothing
        End If

        Return SeVers

    End Function

    ''' <summary>
    ''' Re-reads the installed version, rebuilds the language menu and sets every caption, tooltip
    ''' and legend color in the current language. Save and Reread are reset to disabled.
    ''' </summary>
    Private Sub InitForm()
        Dim LanguageString As String
        Dim i As Integer
        Dim LanguageArray() As String
        Dim NewMenuItem As ToolStripMenuItem
        Dim ex As Exception

        m_CurrentSEVersion = GetCurrentSEVersion()


        i = 0
        ToolStripMenuItem1.DropDownItems.Clear()

        Try
            ' Language entries are numbered from 1. Keys MainForm.Language1, MainForm.Language2
            ' and so on are read until the first missing key.
            i += 1
            Do
                LanguageString = MyNLS.GetNLString("MainForm.Language" & i.ToString, NLSErr)
                If NLSErr = 0 Then
                    ' Each entry reads "Shown text:code". "English:en-US" becomes an item labelled
                    ' English with Tag en-US. An entry without exactly one colon is skipped but
                    ' does not end the loop.
                    LanguageArray = LanguageString.Split(New Char() {":"c})
                    If LanguageArray.Length = 2 Then
                        NewMenuItem = New ToolStripMenuItem
                        NewMenuItem.Text = LanguageArray(0)
                        NewMenuItem.Tag = LanguageArray(1)
                        ' The menu item whose code equals the active language is ticked.
                        NewMenuItem.Checked = (LanguageArray(1) = MyNLS.Language)
                        ToolStripMenuItem1.DropDownItems.Add(NewMenuItem)

                        AddHandler NewMenuItem.Click, AddressOf ToolStripLang_Click
                    End If

                End If
                i += 1

            Loop While NLSErr = 0
        Catch ex

        End Try


        ToolStripMenuItem1.Text = MyNLS.GetNLString("MainForm.LanguageMenu", NLSErr)
        ' Stores the chosen language for the tool family, so the next start picks it up through
        ' GetLanguage.
        SEAddinToolInfo.SetLanguage(MyNLS.Language)

        gboxPreferences.Text = MyNLS.GetNLString("MainForm.GroupGlobalPreferences", NLSErr)

        gboxReadLicense.Text = MyNLS.GetNLString("MainForm.GroupReadLic", NLSErr)
        txtInputFile.Text = MyNLS.GetNLString("MainForm.FileReadText", NLSErr)
        gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr)
        labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, {"?"})
        labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, {"?"})

        labVonBis.Text = ""

        Me.AcceptButton = btnSave
        Me.CancelButton = btnAbbrechen
        btnPreferencePath.Text = MyNLS.GetNLString("MainForm.BtnGlobPath", NLSErr)
        ToolTip1.SetToolTip(btnPreferencePath, MyNLS.GetNLString("MainForm.BtnGlobPathTip", NLSErr))
        BtnPrefReset.Text = MyNLS.GetNLString("MainForm.BtnResetGlobal", NLSErr)
        ToolTip1.SetToolTip(BtnPrefReset, MyNLS.GetNLString("MainForm.BtnResetGlobalTip", NLSErr))
        btnOpenFile.Text = MyNLS.GetNLString("MainForm.BtnLicFile", NLSErr)
        ToolTip1.SetToolTip(btnOpenFile, MyNLS.GetNLString("MainForm.BtnLicFileTip", NLSErr))
        btnAbbrechen.Text = MyNLS.GetNLString("MainForm.BtnAbort", NLSErr)
        ToolTip1.SetToolTip(btnAbbrechen, MyNLS.GetNLString("MainForm.BtnAbortTip", NLSErr))

        btnReread.Enabled = False
        btnReread.Text = MyNLS.GetNLString("MainForm.BtnReread", NLSErr)
        ToolTip1.SetToolTip(btnReread, MyNLS.GetNLString("MainForm.BtnRereadTip", NLSErr))
        btnSave.Enabled = False
        btnSave.Text = MyNLS.GetNLString("MainForm.BtnSave", NLSErr)
        ToolTip1.SetToolTip(btnSave, MyNLS.GetNLString("MainForm.BtnSaveTip", NLSErr))
        btnInfo.Text = MyNLS.GetNLString("MainForm.BtnInfo", NLSErr)
        ToolTip1.SetToolTip(btnInfo, MyNLS.GetNLString("MainForm.BtnInfoTip", NLSErr))

        ' These four legend colors match the row back colors set in DisplayLicenseModel: blue for
        ' licensed, wheat for unlicensed, green for free and pink for error.
        TextBoxLicense.Text = MyNLS.GetNLString("MainForm.ListLegendLicensed", NLSErr)
        TextBoxLicense.BackColor = System.Drawing.Color.LightBlue
        TextBoxNoLicense.Text = MyNLS.GetNLString("MainForm.ListLegendNotLicensed", NLSErr)
        TextBoxNoLicense.BackColor = System.Drawing.Color.Wheat
        TextBoxFree.Text = MyNLS.GetNLString("MainForm.ListLegendFree", NLSErr)
        TextBoxFree.BackColor = System.Drawing.Color.LightGreen
        TextBoxError.Text = MyNLS.GetNLString("MainForm.ListLegendError", NLSErr)
        TextBoxError.BackColor = System.Drawing.Color.LightPink

        ' With no installed version found, license files cannot be opened and the version text
        ' turns dark red.
        If m_CurrentSEVersion = 0 Then
            btnOpenFile.Enabled = False
            labInstalledSEVersion.ForeColor = System.Drawing.Color.DarkRed
        End If

    End Sub

    ''' <summary>
    ''' Loads registry licenses and the tool folder for the installed version, then shows the list.
    ''' Tool licenses are applied only when tools were found and a license version exists; otherwise
    ''' the list shows only what needs no license data.
    ''' </summary>
    Private Sub FillForm()

        Dim ReturnString As String = ""

        If m_CurrentSEVersion > 0 Then
            m_ComputerLics = New VALRETIATools_Licenses
            m_ComputerLics.ReadAllLicenses(m_CurrentSEVersion)

            m_Tools = New SEAddinTools
            m_Tools.SEVersion = m_CurrentSEVersion
            ' A ToolPath that reads empty after this assignment is treated as "no tools": the Info
            ' button is disabled and the empty-list text becomes the list's error row.
            m_Tools.ToolPath = My.Application.Info.DirectoryPath & "\Tools"

            If m_Tools.ToolPath = "" Then
                ReturnString = MyNLS.GetNLString("ToolsInfo.NoTools", NLSErr)
                MsgBox(MyNLS.GetNLString("MainForm.NoTools", NLSErr, My.Application.Info.DirectoryPath & "\Tools"), MsgBoxStyle.Exclamation)
                btnInfo.Enabled = False

            Else
                m_Tools.GetPBUSETools(Nothing, MyNLS.Language, MyNLS, False, False, "")

                If m_Tools.ToolErrors <> "" Then
                    ' Tool load problems are shown but do not stop the form. Tools that did load
                    ' are still listed.
                    MsgBox(MyNLS.GetNLString("MainForm.ToolError", NLSErr) & vbNewLine & m_Tools.ToolErrors, MsgBoxStyle.Exclamation)
                End If
            End If
            If m_Tools.ToolPath <> "" And m_ComputerLics.LicenseVersion > 0 Then
                gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr)
                ' Marks each tool's license status from the registry licenses before the list is
                ' built, because DisplayLicenseModel reads those statuses.
                m_Tools.SetToolLicenses(m_CurrentSEVersion, m_ComputerLics)
                DisplayLicenseModel(m_ComputerLics, "")
                m_IsRegLicenses = True
            Else
                gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr)
                DisplayLicenseModel(m_ComputerLics, ReturnString)
                m_IsRegLicenses = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Resets every tool to unlicensed, reloads registry licenses, re-applies them and refreshes
    ''' each tool's enabled state before redrawing. Without ClearToolLics, statuses from a
    ''' previously opened file would remain.
    ''' </summary>
    Private Sub RereadFromRegistry()
        m_WaitForUserChanges = False

        txtInputFile.Text = MyNLS.GetNLString("MainForm.FileReadText", NLSErr)

        ClearToolLics()

        m_ComputerLics.ReadAllLicenses(m_CurrentSEVersion)
        m_Tools.SetToolLicenses(m_CurrentSEVersion, m_ComputerLics)
        m_Tools.RefreshEnabled()

        ' With registry licenses present, the list equals the stored state, so nothing is pending.
        ' Without them, Reread stays available.
        If m_ComputerLics.LicenseVersion > 0 Then
            DisplayLicenseModel(m_ComputerLics, "")
            btnReread.Enabled = False
            btnSave.Enabled = False
        Else
            m_IsRegLicenses = True
            DisplayLicenseModel(m_ComputerLics, "")
            btnReread.Enabled = True
            btnSave.Enabled = False
        End If

        gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsComputer", NLSErr)
        m_WaitForUserChanges = True

    End Sub

    ''' <summary>
    ''' Returns True only when every needed write reported success. With file licenses, the licenses
    ''' are saved first, tool statuses are rebuilt from the file, and then the checkbox states are
    ''' written. With registry licenses only the checkbox states are written. With neither source
    ''' the function returns its default, False.
    ''' </summary>
    Private Function StoreNewLicenses() As Boolean
        Dim ToolIndex As Integer

        If m_IsFileLicenses Then
            If m_FileLics.LicenseVersion > 0 Then

                StoreNewLicenses = m_FileLics.SaveAllLicenses()

                If StoreNewLicenses Then
                    For i As Integer = 0 To m_Tools.Count - 1
                        ToolIndex = m_Tools.Values(i).ToolIndex
                        ' A licensed tool is matched by its slot: license slots are zero-based, so
                        ' tool index 3 must find LicIndex 3 in slot 2. Indices of 100 and above,
                        ' or beyond MaxIndex, are marked not licensed here.
                        If ToolIndex < 100 And ToolIndex <= m_FileLics.MaxIndex Then
                            If m_FileLics(ToolIndex - 1).LicIndex = ToolIndex Then
                                m_Tools.Values(i).Licensed = SEAddinToolInfo.LicenseStatus.LicenseOK
                            Else
                                m_Tools.Values(i).Licensed = SEAddinToolInfo.LicenseStatus.LicenseNotFound
                            End If
                        Else
                            m_Tools.Values(i).Licensed = SEAddinToolInfo.LicenseStatus.LicenseNotFound
                        End If

                    Next
                    ' The statuses set above decide in SaveToolChecksToReg which tools may be
                    ' written.
                    StoreNewLicenses = SaveToolChecksToReg(m_Tools)

                End If
            End If

        ElseIf m_IsRegLicenses Then
            StoreNewLicenses = SaveToolChecksToReg(m_Tools)

        End If

        m_WaitForUserChanges = True

    End Function

    ''' <summary>
    ''' Writes each list item's checkbox as the tool's enabled state. Only free tools (index 100 or
    ''' above, written here as &amp;H64) and tools with an OK license are written. A tool bound to
    ''' another version is always written as disabled. Items whose Tag is not a loaded tool are
    ''' skipped.
    ''' </summary>
    Private Function SaveToolChecksToReg(TheTools As SEAddinTools) As Boolean
        Dim result As Boolean
        result = True
        Dim ToolId As Integer
        Dim ToolSEVersion As Integer
        Dim ex As Exception

        For lp As Integer = 0 To lvwProducts.Items.Count - 1
            ToolId = lvwProducts.Items(lp).Tag

            Try

                ' The Count test is kept beside ContainsKey. "And" does not short-circuit in VB,
                ' so both are evaluated.
                If TheTools.Count > 0 And TheTools.ContainsKey(ToolId) Then
                    ToolSEVersion = TheTools.Item(ToolId).ToolSEVersion
                    If ToolId >= &H64 Or TheTools.Item(ToolId).Licensed = SEAddinToolInfo.LicenseStatus.LicenseOK Then
                        ' ToolSEVersion 0 marks a tool not tied to a version; it keeps the user's
                        ' choice like a tool for the current version.
                        If ToolSEVersion = 0 Or ToolSEVersion = m_CurrentSEVersion Then
                            result = SEAddinToolInfo.SetEnabled(lvwProducts.Items(lp).Checked, _
                                                TheTools.Item(ToolId).ToolShortName, _
                                                TheTools.Item(ToolId).ToolSEVersion, _
                                                m_CurrentSEVersion)
                        Else
                            result = SEAddinToolInfo.SetEnabled(False, _
                                                TheTools.Item(ToolId).ToolShortName, _
                                                TheTools.Item(ToolId).ToolSEVersion, _
                                                m_CurrentSEVersion)

                        End If


                    End If


                End If

            Catch ex

            End Try
        Next

        Return result

    End Function

    ''' <summary>
    ''' Reads and evaluates a license file against the installed version. On success the file
    ''' licenses replace the registry ones in the list and Save is enabled at once. On failure an
    ''' error row explains why, and only Reread stays enabled.
    ''' </summary>
    Private Sub OpenLicenseFile(ByVal InputFile As String)
        Dim LicenseString As String


        If m_FileLics Is Nothing Then m_FileLics = New VALRETIATools_Licenses
        LicenseString = ReadLicenseFile(InputFile)

        m_WaitForUserChanges = False

        ' Clears statuses from the registry licenses so that only the file decides which tools
        ' count as licensed.
        ClearToolLics()

        gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsFile", NLSErr)

        ' A positive result from EvaluateLicenseString means the file holds licenses usable for
        ' the installed version. The license object is then forced to that version before it is
        ' applied.
        If m_FileLics.EvaluateLicenseString(LicenseString, m_CurrentSEVersion) > 0 Then
            m_FileLics.ForceSEVersion(m_CurrentSEVersion)
            m_IsFileLicenses = True
            m_IsRegLicenses = False
            btnSave.Enabled = True
            btnReread.Enabled = True

            m_Tools.SetToolLicenses(m_CurrentSEVersion, m_FileLics)
            DisplayLicenseModel(m_FileLics, "")

        Else
            btnReread.Enabled = True
            gboxLicenses.Text = MyNLS.GetNLString("MainForm.GroupLicsFileError", NLSErr)

            ' A file written for an older version gets its own message naming that version. Any
            ' other failure is reported as an invalid file.
            If m_FileLics.LicenseFileVersion < m_CurrentSEVersion Then
                DisplayLicenseModel(m_FileLics, MyNLS.GetNLString("MainForm.InvalidSolidEdgeVersion", NLSErr, {m_FileLics.LicenseFileVersion.ToString}))
                btnSave.Enabled = False
            Else
                DisplayLicenseModel(m_FileLics, MyNLS.GetNLString("MainForm.NoValidLicenseFile", NLSErr))
                btnSave.Enabled = False
            End If
        End If

        m_WaitForUserChanges = True

    End Sub

    ''' <summary>
    ''' Returns the decrypted first data line followed by each remaining line, each prefixed with
    ''' "#". Leading lines that start with ";" are skipped as comments. A file of ";..." comments, a
    ''' data line X and lines A and B gives DecryptText(X) &amp; "#A#B".
    ''' </summary>
    Function ReadLicenseFile(ByVal FileName As String) As String
        Dim licEnc As String

        Dim fstream As New FileStream(FileName, FileMode.Open, FileAccess.Read)
        Dim stream As New StreamReader(fstream)
        Dim line As String = ""
        Do
            licEnc = stream.ReadLine()
        Loop While licEnc.StartsWith(";")

        Do While Not stream.EndOfStream
            line = line & "#" & stream.ReadLine()
        Loop
        stream.Close()
        fstream.Close()

        ' Only the first data line is decrypted. The lines after it are passed on as plain text.
        ReadLicenseFile = DecryptText(licEnc) & line

    End Function

    ''' <summary>
    ''' Sets every loaded tool back to "license not found" before a new license source is applied.
    ''' </summary>
    Private Sub ClearToolLics()
        For lp As Integer = 0 To m_Tools.Count - 1
            m_Tools.Values(lp).Licensed = SEAddinToolInfo.LicenseStatus.LicenseNotFound
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds the version and license labels and the product list from one license set. The list
    ''' is filled in three passes: entries of the license set, licensed-range tools with no license,
    ''' and free tools from index 100 up. A non-empty ErrorString replaces the list with a single
    ''' error row.
    ''' </summary>
    Private Sub DisplayLicenseModel(ByVal VALRETIALics As VALRETIATools_Licenses, ByVal ErrorString As String)

        Dim newX As System.Windows.Forms.ListViewItem
        Dim version As String
        Dim i As Integer
        Dim exx As Exception
        Dim ContainsTool As Boolean
        Dim ToolInfo As SEAddinToolInfo
        Dim InfoStrings() As String
        Dim exU As Exception
        Dim c As Integer
        Dim LicenseString As VALRETIATools_Licenses.tLicense


        Dim InfoTextArr1() As String

        ' A license version of 0 means no license data and is shown as "?".
        If VALRETIALics.LicenseVersion = 0 Then
            labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, {"?"})

        ElseIf VALRETIALics.LicenseFileVersion > 0 And VALRETIALics.LicenseFileVersion <> VALRETIALics.LicenseVersion Then
            ' When the file version differs from the license version, both are shown. File version
            ' 220 with license version 219 gives "220  ((219))".
            version = VALRETIALics.LicenseFileVersion.ToString & "  ((" & VALRETIALics.LicenseVersion.ToString & "))"
            labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, {version})
        Else
            labVersion.Text = MyNLS.GetNLString("MainForm.LableVersion", NLSErr, {VALRETIALics.LicenseVersion.ToString})
        End If

        ' Only "Demo", "Normal" and "unknown" go on to fill the list. Any other form clears it and
        ' leaves the method.
        Select Case VALRETIALics.LicenseForm

            Case "Demo"
                labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, {VALRETIALics.LicenseForm})
                labVonBis.Text = MyNLS.GetNLString("MainForm.LableLicDates", NLSErr, {FormatDateTime(VALRETIALics.LicenseValidFrom, DateFormat.ShortDate), FormatDateTime(VALRETIALics.LicenseValidTo, DateFormat.ShortDate)})
                ' The end date is shown in green through the whole last day, since the check
                ' compares against the start of the following day.
                If Now >= VALRETIALics.LicenseValidFrom And Now < (VALRETIALics.LicenseValidTo.AddDays(1)) Then
                    labVonBis.ForeColor = Color.Green
                Else
                    labVonBis.ForeColor = Color.Red
                End If

            Case "Normal"
                labLicType.Text = MyNLS.GetNLString("MainForm.LableLicType", NLSErr, {VALRETIALics.LicenseForm})
                labVonBis.Text = ""

            Case "unknown"
                labLicType.Text = MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr)
                labVonBis.Text = ""
                lvwProducts.Items.Clear()

            Case Else
                labLicType.Text = MyNLS.GetNLString("MainForm.LableInvalidLicType", NLSErr, {VALRETIALics.LicenseForm})
                labVonBis.Text = ""
                lvwProducts.Items.Clear()

                Exit Sub

        End Select

        lvwProducts.CheckBoxes = True
        lvwProducts.View = View.Details
        lvwProducts.FullRowSelect = True
        lvwProducts.ShowItemToolTips = True

        lvwProducts.Items.Clear()
        lvwProducts.FullRowSelect = True

        ' Columns come from the language file: text and width for each of name, ID, version and
        ' tool.
        If ErrorString = "" And Not m_Tools Is Nothing Then
            lvwProducts.Columns.Clear()

            lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColName", NLSErr), MyNLS.GetNLInt("MainForm.ListColNameWidth", NLSErr), System.Windows.Forms.HorizontalAlignment.Left)
            lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColID", NLSErr), MyNLS.GetNLInt("MainForm.ListColIDWidth", NLSErr), System.Windows.Forms.HorizontalAlignment.Center)
            lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColVersion", NLSErr), MyNLS.GetNLInt("MainForm.ListColVersionWidth", NLSErr), System.Windows.Forms.HorizontalAlignment.Center)
            lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ListColTool", NLSErr), MyNLS.GetNLInt("MainForm.ListColToolWidth", NLSErr), System.Windows.Forms.HorizontalAlignment.Left)

            If Not (VALRETIALics Is Nothing) Then
                ' Runs over slots 0 to MaxIndex-1. Slots with an empty name are empty and are
                ' skipped.
                For i = 0 To VALRETIALics.MaxIndex - 1

                    LicenseString = VALRETIALics.Item(i)

                    If LicenseString.LicName <> "" Then
                        Try
                            newX = New System.Windows.Forms.ListViewItem(LicenseString.LicName)
                            newX.Tag = VALRETIALics.Item(i).LicIndex
                            newX.SubItems.Add(LicenseString.LicIndex.ToString)
                            ' A license whose tool is not installed gets a pink row with the raw
                            ' license name and an unchecked box.
                            ContainsTool = m_Tools.ContainsKey(LicenseString.LicIndex)
                            If Not ContainsTool Then
                                newX.BackColor = System.Drawing.Color.LightPink
                                newX.ToolTipText = MyNLS.GetNLString("MainForm.ToolNotFound", NLSErr)
                                newX.Checked = False
                            Else
                                newX.Text = m_Tools.Item(LicenseString.LicIndex).ToolName
                                newX.SubItems.Add(m_Tools.Item(LicenseString.LicIndex).ToolSEVersion.ToString)
                                newX.SubItems.Add(m_Tools.Item(LicenseString.LicIndex).AssName)
                                newX.Checked = m_Tools.Item(LicenseString.LicIndex).Enabled

                                ' VersionString is split on commas. When it has at least two
                                ' parts, the first two are shown in the tooltip.
                                InfoTextArr1 = m_Tools.Item(LicenseString.LicIndex).VersionString.Split(New Char() {","c})
                                newX.ToolTipText = m_Tools.Item(LicenseString.LicIndex).ToolDescription
                                If InfoTextArr1.Length > 1 Then newX.ToolTipText = newX.ToolTipText & vbNewLine & vbNewLine & MyNLS.GetNLString("MainForm.ListTT", NLSErr, {InfoTextArr1(0), InfoTextArr1(1)})

                                Select Case m_Tools.Item(LicenseString.LicIndex).Licensed
                                    Case SEAddinToolInfo.LicenseStatus.LicenseOK
                                        newX.ToolTipText = newX.ToolTipText & vbNewLine & " " & MyNLS.GetNLString("MainForm.LicOK", NLSErr)
                                    Case SEAddinToolInfo.LicenseStatus.LicenseInvalid
                                        newX.ToolTipText = newX.ToolTipText & vbNewLine & " " & MyNLS.GetNLString("MainForm.LicInvalid", NLSErr)
                                    Case SEAddinToolInfo.LicenseStatus.LicenseDateFail
                                        newX.ToolTipText = newX.ToolTipText & vbNewLine & " " & MyNLS.GetNLString("MainForm.LicDate", NLSErr)
                                    Case SEAddinToolInfo.LicenseStatus.LicenseNoTool
                                        newX.ToolTipText = newX.ToolTipText & vbNewLine & " " & MyNLS.GetNLString("MainForm.LicTool", NLSErr)
                                    Case SEAddinToolInfo.LicenseStatus.LicenseVersionFail
                                        newX.ToolTipText = newX.ToolTipText & vbNewLine & " " & MyNLS.GetNLString("MainForm.LicVers", NLSErr)
                                End Select

                                ' Only tools built for the installed version keep their enabled
                                ' state. Others are shown unchecked in red.
                                If m_CurrentSEVersion = m_Tools.Item(LicenseString.LicIndex).ToolSEVersion Then
                                    newX.Checked = m_Tools.Item(LicenseString.LicIndex).Enabled
                                Else
                                    newX.Checked = False
                                    newX.ForeColor = Color.Red
                                End If
                                newX.BackColor = System.Drawing.Color.LightBlue
                            End If

                            lvwProducts.Items.Add(newX)

                        Catch exx

                        End Try

                    End If

                Next
                ' Lets the list repaint between passes.
                Application.DoEvents()

                For c = 0 To m_Tools.Count - 1
                    With m_Tools.Values(c)
                        ' Second pass: licensed-range tools that no license marked as found, shown
                        ' on wheat. Gray text (current version) is what ItemChecked uses to refuse
                        ' ticks; red marks other versions.
                        If .ToolIndex < 100 And .Licensed = SEAddinToolInfo.LicenseStatus.LicenseNotFound Then
                            Try
                                newX = New System.Windows.Forms.ListViewItem(.ToolName)
                                newX.Tag = .ToolIndex
                                newX.SubItems.Add(.ToolIndex.ToString)
                                newX.Checked = False
                                newX.SubItems.Add(.ToolSEVersion.ToString)
                                newX.SubItems.Add(.AssName)
                                InfoStrings = .VersionString.Split(New Char() {","c})
                                newX.ToolTipText = .ToolDescription
                                If InfoStrings.Length > 1 Then newX.ToolTipText = newX.ToolTipText & vbNewLine & vbNewLine & MyNLS.GetNLString("MainForm.ListTT", NLSErr, {InfoStrings(0), InfoStrings(1)})
                                newX.ToolTipText = newX.ToolTipText & vbNewLine & " " & MyNLS.GetNLString("MainForm.LicNoLicense", NLSErr)

                                If m_CurrentSEVersion = .ToolSEVersion Then
                                    newX.ForeColor = Color.Gray
                                Else
                                    newX.ForeColor = Color.Red
                                End If
                                newX.BackColor = System.Drawing.Color.Wheat
                                lvwProducts.Items.Add(newX)
                            Catch exU

                            End Try

                        End If

                    End With
                Next

            Else
                labLicType.Text = MyNLS.GetNLString("MainForm.LableNoLicenses", NLSErr)
                labVonBis.Text = ""
                lvwProducts.Items.Clear()
            End If
            Application.DoEvents()

            ' Free tools are read by consecutive index from 100 and the loop stops at the first
            ' missing index. If 100 and 101 exist but 102 does not, 103 and later are not listed.
            For c = 100 To 200
                If Not m_Tools.ContainsKey(c) Then Exit For
                ToolInfo = m_Tools.Item(c)
                newX = New System.Windows.Forms.ListViewItem(ToolInfo.ToolName)
                newX.Tag = c
                newX.SubItems.Add("-")
                newX.SubItems.Add(ToolInfo.ToolSEVersion.ToString)
                newX.Checked = m_Tools.Item(c).Enabled
                newX.BackColor = System.Drawing.Color.LightGreen
                newX.ToolTipText = ToolInfo.VersionString
                newX.SubItems.Add(ToolInfo.AssName)
                ' Version 0 counts as matching here too, like the check in SaveToolChecksToReg.
                If (m_CurrentSEVersion = m_Tools.Item(c).ToolSEVersion) Or m_Tools.Item(c).ToolSEVersion = 0 Then
                    newX.Checked = m_Tools.Item(c).Enabled
                Else
                    newX.Checked = False
                    newX.ForeColor = Color.Red
                End If
                lvwProducts.Items.Add(newX)
                ToolInfo = Nothing
            Next

        Else
            ' Error view: no checkboxes and one fixed-width column holding ErrorString.
            lvwProducts.CheckBoxes = False
            lvwProducts.Columns.Clear()

            lvwProducts.Columns.Add(MyNLS.GetNLString("MainForm.ToolError", NLSErr), 340, System.Windows.Forms.HorizontalAlignment.Left)
            newX = New System.Windows.Forms.ListViewItem(ErrorString)
            lvwProducts.Items.Add(newX)

        End If

    End Sub

End Class
