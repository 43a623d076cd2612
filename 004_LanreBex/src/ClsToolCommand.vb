Imports SolidEdgeFramework_VALRETIA

''' <summary>
''' Ergebnis der Befehlsschritte: weiter (Befehl bleibt aktiv) oder abbrechen (Befehl endet).
''' </summary>
Friend Enum CommandStepsResult
    ContinueCommand = 0
    AbortCommand = 1
End Enum

''' <summary>
''' Ein laufender Befehl: er läuft über das Befehlsobjekt der Anwendung (CreateCommand). Beim
''' Aktivieren laufen zuerst die Schritte; ein RunAndTerminate-Befehl endet danach, ein Befehl mit
''' Dialog zeigt ihn schwebend oder angedockt (ToolBase.SetFormMode), bis der Befehl endet.
''' </summary>
Friend Class ClsToolCommand

    Private WithEvents _SECommand As SolidEdgeFramework_VALRETIA.Command
    Private _TCommandInfo As ToolCommandInfo
    Private _IsStarted As Boolean = False
    Private _StepsDone As Boolean = False
    Private _FrmLeft As Integer = FORM_DEF_X
    Private _FrmTop As Integer = FORM_DEF_Y

    Friend ReadOnly Property IsStarted As Boolean
        Get
            Return _IsStarted
        End Get
    End Property

    Friend ReadOnly Property TCommandInfo As ToolCommandInfo
        Get
            Return _TCommandInfo
        End Get
    End Property

    '   Befehl über die Anwendung starten; Start löst Activate aus
    Friend Sub StartCommand(ByVal TCInfo As ToolCommandInfo)
        _TCommandInfo = TCInfo
        _StepsDone = False
        _SECommand = TCInfo.Parent.SEApplication.CreateCommand(2)    ' wie im Bemaßungseditor
        If TCInfo.DoMouseEvents Then TCInfo.SEMouse = _SECommand.Mouse
        _IsStarted = True
        _SECommand.Start()
    End Sub

    '   Befehl beenden: Done löst Terminate aus
    Friend Sub TerminateCommand()
        If _SECommand IsNot Nothing Then
            _SECommand.Done = True
        End If
    End Sub

    ''' <summary>
    ''' Hide = True: Dialog ausblenden, Hide = False: Dialog nach vorne holen.
    ''' </summary>
    Friend Sub FormToTop(ByVal Hide As Boolean)
        If Not _IsStarted Or Not _TCommandInfo.HasDialog Then Exit Sub
        If Hide Then
            _TCommandInfo.Dialog.Hide()
        Else
            _TCommandInfo.Dialog.Show()
            _TCommandInfo.Dialog.TopMost = True
            _TCommandInfo.Dialog.TopMost = False
        End If
    End Sub

#Region "Befehlsereignisse"

    Private Sub Cmd_Activate() Handles _SECommand.Activate
        Try
            If Not _StepsDone Then
                _StepsDone = True
                If _TCommandInfo.ToolSteps.InitFunctionSteps(_TCommandInfo) = CommandStepsResult.AbortCommand _
                        Or _TCommandInfo.RunAndTerminate Then
                    TerminateCommand()
                    Exit Sub
                End If
                If _TCommandInfo.HasDialog Then
                    ToolBase.SetFormMode(_TCommandInfo.Dialog, _TCommandInfo.Parent.SEApplication, False, _
                                         _TCommandInfo.DialogFloating, _FrmLeft, _FrmTop)
                End If
            End If
            FormToTop(False)
        Catch ex As Exception
            g_logging.WriteLog(ex.Message)
        End Try
    End Sub

    Private Sub Cmd_Deactivate() Handles _SECommand.Deactivate
        Try
            _TCommandInfo.ToolSteps.DeactivateFunction()
        Catch ex As Exception
            g_logging.WriteLog(ex.Message)
        End Try
    End Sub

    Private Sub Cmd_Terminate() Handles _SECommand.Terminate
        If Not _IsStarted Then Exit Sub
        _IsStarted = False
        Try
            If _TCommandInfo.HasDialog Then
                ToolBase.GetCurrentLocation(_TCommandInfo.Dialog, _TCommandInfo.DialogFloating, _FrmLeft, _FrmTop)
            End If
            _TCommandInfo.ToolSteps.TerminateFunction()
        Catch ex As Exception
            g_logging.WriteLog(ex.Message)
        Finally
            ToolBase.ReleaseCOM(_SECommand)
            _SECommand = Nothing
        End Try
    End Sub

#End Region

End Class

''' <summary>
''' Die Schritte eines Befehls. InitFunctionSteps läuft beim Start, DeactivateFunction beim
''' Verlassen, TerminateFunction am Ende des Befehls.
''' </summary>
Friend Class CommandSteps

    Private _TCommandInfo As ToolCommandInfo
    Protected _StatusText As String = ""

    Friend ReadOnly Property TCommandInfo As ToolCommandInfo
        Get
            Return _TCommandInfo
        End Get
    End Property

    '   Grundschritt: ohne Anwendung kann kein Befehl laufen
    Friend Overridable Function InitFunctionSteps(ByVal TCInfo As ToolCommandInfo) As CommandStepsResult
        _TCommandInfo = TCInfo
        If TCInfo.Parent.SEApplication Is Nothing Then Return CommandStepsResult.AbortCommand
        Return CommandStepsResult.ContinueCommand
    End Function

    '   Befehl verlassen: ein angedockter Dialog wird ausgeblendet
    Friend Overridable Sub DeactivateFunction()
        If _TCommandInfo IsNot Nothing AndAlso _TCommandInfo.HasDialog AndAlso Not _TCommandInfo.DialogFloating Then
            _TCommandInfo.Dialog.Hide()
        End If
    End Sub

    '   Befehl beenden: Dialog schließen (er bleibt für den nächsten Start erhalten), Maus freigeben
    Friend Overridable Sub TerminateFunction()
        If _TCommandInfo Is Nothing Then Exit Sub
        If _TCommandInfo.HasDialog Then _TCommandInfo.Dialog.Hide()
        If _TCommandInfo.SEMouse IsNot Nothing Then
            ToolBase.ReleaseCOM(_TCommandInfo.SEMouse)
            _TCommandInfo.SEMouse = Nothing
        End If
    End Sub

End Class
