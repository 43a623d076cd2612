' Drives the tool's form from the lifecycle of a host command. StartCommand creates and starts the
' command, after which the host raises Activate, Deactivate, Idle and Terminate through the
' WithEvents field. Activate records the form type in m_FormType, and Deactivate and Terminate
' dispatch on that stored value instead of reading the option again. m_IsDeactivated lets Idle
' skip work while the form is hidden, and TerminateCommand ends the command from the tool side and
' releases the COM reference.
Imports SolidEdgeFramework_VALRETIA


''' <summary>
''' Wraps one Solid Edge command. Activate reads the FormType option to choose between the groups
''' form and the main form; Deactivate and Terminate act on the form that Activate showed.
''' </summary>
Class ToolCommands

    ''' <summary>
    ''' Stays -1 when StartCommand runs without a host application.
    ''' </summary>
    Private _CommandID As Integer = -1

    Private WithEvents m_SECommand As Command
    Private m_CForm As frmMain
    Private m_GForm As frmMainGroups
    Private m_FormType As ToolPrivateProperties.FormTypes

    Private m_IsDeactivated As Boolean

    ''' <summary>
    ''' m_IsDeactivated is cleared before Start, so Idle events that follow are not suppressed by an
    ''' earlier deactivation.
    ''' </summary>
    Public Sub StartCommand(ByVal CmdID As Integer)

        If SEApplication Is Nothing Then
            _CommandID = -1
            Return
        End If

        _CommandID = CmdID

        m_SECommand = SEApplication.CreateCommand(2)

        m_IsDeactivated = False

        m_SECommand.Start()

    End Sub

    ''' <summary>
    ''' ReleaseCOM ignores Nothing, so calling this before StartCommand does nothing.
    ''' </summary>
    Public Sub TerminateCommand()

        If Not m_SECommand Is Nothing Then
            m_SECommand.Done = True
        End If

        RalvoVan.ReleaseCOM(m_SECommand)

    End Sub

    ''' <summary>
    ''' Acts only when the FormFloating option is set, and checks the main form first, so when both
    ''' forms exist the groups form is left alone. Setting TopMost to True and then to False raises
    ''' the form without keeping it always on top.
    ''' </summary>
    Public Sub FormToTop(ByVal Hide As Boolean)

        ' Hide = True : Form wird ausgeblendet
        ' Hide = False : Form wird nach oben gebracht

        If Not m_CForm Is Nothing And ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormFloating Then
            If Hide Then
                m_CForm.Hide()
            Else
                m_CForm.Show()
                m_CForm.TopMost = True
                m_CForm.TopMost = False
            End If

        ElseIf Not m_GForm Is Nothing And ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormFloating Then
            If Hide Then
                m_GForm.Hide()
            Else
                m_GForm.Show()
                m_GForm.TopMost = True
                m_GForm.TopMost = False
            End If

        End If

    End Sub

#Region "Command Events..."

    ''' <summary>
    ''' The form is reused across activations and only created when missing; a new form takes its
    ''' floating or docked mode. Errors are shown in a message box instead of leaving the handler.
    ''' </summary>
    Private Sub Cmd_Activate() Handles m_SECommand.Activate

        Try
            m_FormType = ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormType
            Select Case m_FormType
                Case ToolPrivateProperties.FormTypes.GroupsForm
                    If m_GForm Is Nothing Then
                        m_GForm = New frmMainGroups
                        SetFormMode(m_GForm, SEApplication, False, ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormFloating, 0, 0)
                    End If
                    m_GForm.SECmd = m_SECommand
                    m_IsDeactivated = False
                    m_GForm.Show()
                Case Else
                    If m_CForm Is Nothing Then
                        m_CForm = New frmMain
                        SetFormMode(m_CForm, SEApplication, False, ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)).FormFloating, 0, 0)
                    End If
                    m_CForm.SECmd = m_SECommand
                    m_IsDeactivated = False
                    m_CForm.Show()
            End Select

        Catch ex As System.Exception

            MsgBox(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Hides rather than closes, so the form survives until the next Activate; the flag stops Idle
    ''' from showing it again.
    ''' </summary>
    Private Sub Cmd_Deactivate() Handles m_SECommand.Deactivate

        Select Case m_FormType
            Case ToolPrivateProperties.FormTypes.GroupsForm
                m_GForm.Hide()
            Case Else
                m_CForm.Hide()
        End Select
        m_IsDeactivated = True

    End Sub

    Private Sub Cmd_Terminate() Handles m_SECommand.Terminate

        ' Clearing the field after Dispose makes the next Activate build a new form and run
        ' SetFormMode again.
        Select Case m_FormType
            Case ToolPrivateProperties.FormTypes.GroupsForm
                m_GForm.Close()
                m_GForm.SECmd = Nothing
                m_GForm.Dispose()
                m_GForm = Nothing
            Case Else
                m_CForm.Close()
                m_CForm.SECmd = Nothing
                m_CForm.Dispose()
                m_CForm = Nothing
        End Select

    End Sub

    ''' <summary>
    ''' Runs on each idle notification: when the host's WindowState equals 1 the floating form is
    ''' hidden, otherwise it is shown and raised.
    ''' </summary>
    Private Sub Cmd_Idle(ByVal lCount As Integer, ByRef pbMore As Boolean) Handles m_SECommand.Idle

        If m_IsDeactivated = True Then
            Exit Sub
        Else
            If SEApplication.WindowState = 1 Then
                FormToTop(True)
            Else
                FormToTop(False)
            End If
        End If

    End Sub

#End Region

End Class
