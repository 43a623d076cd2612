
''' <summary>
''' Dialog des Befehls Tabelleneigenschaften: zeigt die Blattinformation (TolTabelle.GetDraftInfo)
''' und die Tabelleneinstellungen, die Command1Steps vorbereitet hat. Die Knöpfe zeichnen die
''' Tabelle damit, speichern die Einstellungen am Blatt oder am Hintergrund, löschen die Tabelle
''' und schließen den Dialog (das beendet den Befehl).
''' </summary>
Friend Class frmMain
    Inherits Form

    ''' <summary>
    ''' This is set before the dialog is shown; VisibleChanged does nothing while it is Nothing, and
    ''' TCmd and Steps both read through it.
    ''' </summary>
    Friend MyTCommandInfo As ToolCommandInfo

    ''' <summary>
    ''' This is the settings object last loaded into the controls. It is compared by reference, so
    ''' hiding and showing within one command run leaves edited values alone, while a new object
    ''' from Command1Steps reloads them.
    ''' </summary>
    Private _LoadedAttributes As TolTableProperties
    ''' <summary>
    ''' Each list and text box has its caption label here; check boxes have none and carry their own
    ''' text.
    ''' </summary>
    Private _Labels As New Dictionary(Of Control, Label)

    Friend WithEvents lblInfo As New Label
    Friend WithEvents cboForm As New ComboBox
    Friend WithEvents cboPos As New ComboBox
    Friend WithEvents txtOffsetX As New TextBox
    Friend WithEvents txtOffsetY As New TextBox
    Friend WithEvents chkAutoAlign As New CheckBox
    Friend WithEvents chkHeaderTop As New CheckBox
    Friend WithEvents cboFilter As New ComboBox
    Friend WithEvents chkSortAsc As New CheckBox
    Friend WithEvents txtLineHeight As New TextBox
    Friend WithEvents txtFont As New TextBox
    Friend WithEvents txtFontSize As New TextBox
    Friend WithEvents chkBackground As New CheckBox
    Friend WithEvents btnDraw As New Button
    Friend WithEvents btnSave As New Button
    Friend WithEvents btnDelete As New Button
    Friend WithEvents btnClose As New Button

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.ShowInTaskbar = False
        Me.StartPosition = FormStartPosition.Manual
        Me.ClientSize = New Size(360, 430)
        Me.Text = MY_NAME

        lblInfo.SetBounds(10, 8, 340, 64)
        Me.Controls.Add(lblInfo)

        Dim Row As Integer = 78
        For Each Ctrl As Control In New Control() {cboForm, cboPos, txtOffsetX, txtOffsetY, chkAutoAlign, chkHeaderTop, _
                                                   cboFilter, chkSortAsc, txtLineHeight, txtFont, txtFontSize, chkBackground}
            If TypeOf Ctrl Is CheckBox Then
                Ctrl.SetBounds(10, Row, 340, 22)
            Else
                Dim Lbl As New Label
                Lbl.SetBounds(10, Row + 3, 140, 20)
                Me.Controls.Add(Lbl)
                _Labels(Ctrl) = Lbl
                Ctrl.SetBounds(155, Row, 195, 22)
            End If
            If TypeOf Ctrl Is ComboBox Then CType(Ctrl, ComboBox).DropDownStyle = ComboBoxStyle.DropDownList
            Me.Controls.Add(Ctrl)
            Row += 26
        Next

        btnDraw.SetBounds(10, Row + 8, 82, 26)
        btnSave.SetBounds(96, Row + 8, 82, 26)
        btnDelete.SetBounds(182, Row + 8, 82, 26)
        btnClose.SetBounds(268, Row + 8, 82, 26)
        Me.Controls.AddRange(New Control() {btnDraw, btnSave, btnDelete, btnClose})
    End Sub

    Private ReadOnly Property TCmd As ClsToolCommands
        Get
            Return MyTCommandInfo.Parent
        End Get
    End Property

    ''' <summary>
    ''' This assumes the command's steps are Command1Steps; any other type makes the cast throw.
    ''' </summary>
    Private ReadOnly Property Steps As Command1Steps
        Get
            Return CType(MyTCommandInfo.ToolSteps, Command1Steps)
        End Get
    End Property

    Private Function T(ByVal Key As String) As String
        Return TCmd.NLS.GetNLString(Key)
    End Function

    '   Texte und Werte beim Anzeigen für jede neue Befehlsausführung übernehmen
    Private Sub frmMain_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible OrElse MyTCommandInfo Is Nothing Then Exit Sub
        If Steps.TabAttributes Is Nothing OrElse Steps.TabAttributes Is _LoadedAttributes Then Exit Sub
        _LoadedAttributes = Steps.TabAttributes

        Me.Text = T("FormMain.Caption")
        ' This array runs parallel to Ctrls. An empty entry marks a check box, which has no entry
        ' in _Labels and is skipped.
        Dim Labels() As String = {"TableForm", "Position", "OffsetX", "OffsetY", "", "", "Filter", "", "LineHeight", "Font", "FontSize", ""}
        Dim Ctrls() As Control = {cboForm, cboPos, txtOffsetX, txtOffsetY, chkAutoAlign, chkHeaderTop, cboFilter, chkSortAsc, txtLineHeight, txtFont, txtFontSize, chkBackground}
        For i As Integer = 0 To Ctrls.Length - 1
            If Labels(i) <> "" Then _Labels(Ctrls(i)).Text = T("FormMain." & Labels(i))
        Next
        chkAutoAlign.Text = T("FormMain.AutoAlign")
        chkHeaderTop.Text = T("FormMain.HeaderTop")
        chkSortAsc.Text = T("FormMain.SortAscending")
        chkBackground.Text = T("FormMain.SaveToBackground")
        btnDraw.Text = T("FormMain.Draw")
        btnSave.Text = T("FormMain.Save")
        btnDelete.Text = T("FormMain.Delete")
        btnClose.Text = T("FormMain.Close")
        ' The counts equal the members of TableForm, TablePosition and DimFilterConstants, because
        ' list index i stands for enum value i.
        FillList(cboForm, "FormMain.TableForm", 5)
        FillList(cboPos, "FormMain.Position", 4)
        FillList(cboFilter, "FormMain.Filter", 3)

        ' A Label breaks lines at vbCrLf, so the vbLf separators of the info text are converted.
        lblInfo.Text = TolTabelle.GetDraftInfo(TCmd).Replace(vbLf, vbCrLf)

        With Steps.TabAttributes
            ' This needs the lists filled above; otherwise the index would be out of range.
            cboForm.SelectedIndex = .TabellenForm
            cboPos.SelectedIndex = .SelectPos
            chkAutoAlign.Checked = .AutoAlign
            chkHeaderTop.Checked = .ColumnHeaderAtTop
            cboFilter.SelectedIndex = .Filter
            chkSortAsc.Checked = .SortAscending
            txtLineHeight.Text = TolTabelle.FormatLength(.LineHeight)
            txtFont.Text = .Schriftart
            txtFontSize.Text = TolTabelle.FormatLength(.Schriftgrad)
        End With
        ShowOffsets()
    End Sub

    '   Einträge "<Key>1" .. "<Key>n" der Sprachdatei
    Private Sub FillList(ByVal Box As ComboBox, ByVal Key As String, ByVal Count As Integer)
        Box.Items.Clear()
        For i As Integer = 1 To Count
            Box.Items.Add(T(Key & i.ToString))
        Next
    End Sub

    '   die Abstände gehören zur gewählten Ecke
    Private Sub ShowOffsets()
        ' Both stay 0 if SelectPos is none of the four corners.
        Dim X, Y As Double
        With Steps.TabAttributes
            Select Case .SelectPos
                ' With the defaults, TopRight shows RightT 0.01 and TopR 0.01.
                Case TolTableProperties.TablePosition.TopLeft : X = .LeftT : Y = .TopL
                Case TolTableProperties.TablePosition.TopRight : X = .RightT : Y = .TopR
                Case TolTableProperties.TablePosition.BottomLeft : X = .LeftB : Y = .BottomL
                Case TolTableProperties.TablePosition.BottomRight : X = .RightB : Y = .BottomR
            End Select
        End With
        txtOffsetX.Text = TolTabelle.FormatLength(X)
        txtOffsetY.Text = TolTabelle.FormatLength(Y)
    End Sub

    Private Sub cboPos_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cboPos.SelectionChangeCommitted
        ' The new corner is stored at once, so the boxes show that corner's stored offsets; values
        ' typed into the boxes reach the settings only through TakeValues.
        Steps.TabAttributes.SelectPos = CType(cboPos.SelectedIndex, TolTableProperties.TablePosition)
        ShowOffsets()
    End Sub

    '   Werte des Dialogs in die Einstellungen des Befehls übernehmen
    Private Sub TakeValues()
        ' Only the pair of the selected corner is overwritten; the other three corners keep their
        ' offsets.
        Dim X As Double = TolTabelle.ParseLength(txtOffsetX.Text)
        Dim Y As Double = TolTabelle.ParseLength(txtOffsetY.Text)
        With Steps.TabAttributes
            .TabellenForm = CType(cboForm.SelectedIndex, TolTableProperties.TableForm)
            .SelectPos = CType(cboPos.SelectedIndex, TolTableProperties.TablePosition)
            Select Case .SelectPos
                Case TolTableProperties.TablePosition.TopLeft : .LeftT = X : .TopL = Y
                Case TolTableProperties.TablePosition.TopRight : .RightT = X : .TopR = Y
                Case TolTableProperties.TablePosition.BottomLeft : .LeftB = X : .BottomL = Y
                Case TolTableProperties.TablePosition.BottomRight : .RightB = X : .BottomR = Y
            End Select
            .AutoAlign = chkAutoAlign.Checked
            .ColumnHeaderAtTop = chkHeaderTop.Checked
            .Filter = CType(cboFilter.SelectedIndex, TolTableProperties.DimFilterConstants)
            .SortAscending = chkSortAsc.Checked
            .LineHeight = TolTabelle.ParseLength(txtLineHeight.Text)
            .Schriftart = txtFont.Text
            .Schriftgrad = TolTabelle.ParseLength(txtFontSize.Text)
        End With
    End Sub

    Private Sub btnDraw_Click(sender As Object, e As EventArgs) Handles btnDraw.Click
        ' The dialog values are taken first, so the table is drawn with what is shown; the info
        ' text is then read again.
        TakeValues()
        TolTabelle.PasTab_Zeichnen(TCmd, Steps.TabAttributes, Nothing)
        lblInfo.Text = TolTabelle.GetDraftInfo(TCmd).Replace(vbLf, vbCrLf)
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        TakeValues()
        ' The check box chooses whether the settings are saved to the sheet or to the background.
        TolTabelle.SavePassTabAttributes(Steps.TabAttributes, chkBackground.Checked)
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ' Deletes the table without taking the dialog values.
        TolTabelle.Delete_PasTab(TCmd)
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Ends the command; the base CommandSteps.TerminateFunction then hides the dialog rather
        ' than disposing of it.
        TCmd.TerminateCommand()
    End Sub

    '   Schließen über den Fensterrahmen beendet ebenfalls den Befehl; der Dialog bleibt erhalten
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user is cancelled and turned into ending the command, which keeps
        ' the form for the next run; other reasons, such as shutdown, close it normally.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            TCmd.TerminateCommand()
        End If
    End Sub

End Class
