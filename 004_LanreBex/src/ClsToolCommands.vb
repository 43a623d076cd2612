' Keeps track of which tool command of a Solid Edge add-in is running. It starts a new command by
' id, shuts down any still-started command first, and reports whether commands can be activated
' for the active document. ClsToolCommands owns an array of ToolCommandInfo entries, filled once
' in the constructor by ToolBase.InitCommandList, and builds a new ClsToolCommand from the entry
' at the requested index on each start. Before the running command is terminated it is moved into
' the previous-command field, and the running field is cleared. ToolCommandInfo carries each
' command's settings: id, owner, steps, dialog form and event flags.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeConstant_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports VALRETIA.Framework.Text
Imports VALRETIA.Framework

Friend Class ClsToolCommands
    Private _SEAppl As SolidEdgeFramework_VALRETIA.Application
    Private _NLS As NLS
    Private _Options As MyProgramOptions
    Private _SETableObject As SE_Table
    '########################################################################
    ' Declaration section
    Dim _ToolCommands(1) As ToolCommandInfo
    ''' <summary>
    ''' The running command and the last one handed to TerminateCommand are kept apart so
    ''' TerminateCommand can detect a previous command that still reports itself started.
    ''' </summary>
    Private _RunningCommand As ClsToolCommand = Nothing
    Private _PreviousCommand As ClsToolCommand = Nothing
    Private _SolidEdgeMPack As Integer
    Private _HelpFile As String
    Private _TestActivation As Boolean


    '########################################################################

    Public Sub New()
        ' The list must be filled before StartCommand runs, since StartCommand indexes it directly
        ' by CmdID.
        ToolBase.InitCommandList(_ToolCommands, Me)
    End Sub


    ''' <summary>
    ''' Yields the command only while IsStarted is true; a command object that exists but is not
    ''' started yields Nothing.
    ''' </summary>
    Friend ReadOnly Property CurrentCommand As ClsToolCommand
        Get
            If Not _RunningCommand Is Nothing Then
                If _RunningCommand.IsStarted = True Then
                    Return _RunningCommand
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public Property SEApplication As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEAppl
        End Get
        Set(value As SolidEdgeFramework_VALRETIA.Application)
            _SEAppl = value
        End Set
    End Property
    Public Property NLS As NLS
        Get
            Return _NLS
        End Get
        Set(value As NLS)
            _NLS = value
        End Set
    End Property

    Public Property Options As MyProgramOptions
        Get
            Return _Options
        End Get
        Set(value As MyProgramOptions)
            _Options = value
        End Set
    End Property

    Public Property SolidEdgeMPack As Integer
        Get
            Return _SolidEdgeMPack
        End Get
        Set(value As Integer)
            _SolidEdgeMPack = value
        End Set
    End Property

    Public Property HelpFile As String
        Get
            Return _HelpFile
        End Get
        Set(value As String)
            _HelpFile = value
        End Set
    End Property
    Public Property TestActivation As Boolean
        Get
            Return _TestActivation
        End Get
        Set(value As Boolean)
            _TestActivation = value
        End Set
    End Property

    Public ReadOnly Property SETable As SE_Table
        Get
            Return _SETableObject
        End Get
    End Property

    Public Sub StartCommand(ByVal CmdID As Integer)
        ' These refresh on every call and happen before the id check, so even a rejected id gets a
        ' new five-column table.
        _SolidEdgeMPack = ToolBase.GetSEMPVersion(_SEAppl)
        _SETableObject = New SE_Table
        _SETableObject.ColumnCount = 5
        ' With two entries Count - 1 is 1, so an id of -1 or 2 shows the message and returns,
        ' leaving any running command untouched.
        If CmdID < 0 Or CmdID > _ToolCommands.Count - 1 Then
            MsgBox("command not implemented " & CmdID.ToString)
            Exit Sub
        End If
        ' terminate if running
        If Not (_RunningCommand Is Nothing) Then
            If _RunningCommand.IsStarted = True Then
                If _RunningCommand.TCommandInfo.HasDialog Then
                    ' The dialog is hidden first, and the running field is cleared before
                    ' TerminateCommand is called. As a result, CurrentCommand already returns
                    ' Nothing while termination runs.
                    _RunningCommand.TCommandInfo.Dialog.Hide()
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing
                _PreviousCommand.TerminateCommand()
            End If
        End If

        ' Each start creates a fresh command object from the stored ToolCommandInfo, so no state
        ' from an earlier run of the same id is reused.
        _RunningCommand = New ClsToolCommand
        _RunningCommand.StartCommand(_ToolCommands(CmdID))


    End Sub
    Public Sub TerminateCommand()
        ' if control started -> terminate
        If Not (_RunningCommand Is Nothing) Then
            If _RunningCommand.IsStarted = True Then
                ' A previous command that is still started only triggers a message; termination of
                ' the current one goes ahead regardless.
                If Not _PreviousCommand Is Nothing Then
                    If _PreviousCommand.IsStarted Then
                        MsgBox("Error command is still running")
                    End If
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing
                _PreviousCommand.TerminateCommand()
            End If
        End If
    End Sub

    ''' <summary>
    ''' activate dialog or unload dialog
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub FormToTop(ByVal Hide As Boolean)
        ' Only the dialog check is made here; IsStarted is not tested, so a created but unstarted
        ' command still receives the call.
        If _RunningCommand IsNot Nothing Then
            If _RunningCommand.TCommandInfo.HasDialog Then
                _RunningCommand.FormToTop(Hide)
            End If
        End If
    End Sub
    ''' <summary>
    ''' used to enable or disable the menu productgroup in the frmMenu_PS
    ''' </summary>
    ''' <param name="CmdId"></param>
    ''' <param name="SEAppl"></param>
    ''' <returns>0 - inactive, 1 - active, -1 - error</returns>
    ''' <remarks></remarks>
    Public Function GetActivation(ByVal CmdId As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        ' Returns 1 only for a draft document whose active section is the working section. Any
        ' other document type or section gives 0, and an exception while reading the document
        ' gives -1.
        If SEAppl.ActiveDocumentType = DocumentTypeConstants.igDraftDocument Then
            Try
                Dim oDraftDoc As DraftDocument = SEAppl.ActiveDocument
                If oDraftDoc.ActiveSectionType = SheetSectionTypeConstants.igWorkingSection Then
                    ToolBase.ReleaseCOM(oDraftDoc)
                    Return 1
                Else
                    ToolBase.ReleaseCOM(oDraftDoc)
                    Return 0
                End If

            Catch ex As Exception
                Return -1
            End Try

        End If
        Return 0
    End Function

End Class
''' <summary>
''' Holds one command's configuration. The id and parent are fixed at construction, and the other
''' values are set afterwards through the properties.
''' </summary>
Friend Class ToolCommandInfo
    Private _CommandID As Integer = 0
    Private _Dialog As Form
    Private _Parent As ClsToolCommands
    Private _ToolSteps As CommandSteps
    ''' <summary>
    ''' Defaults to true, so a command runs and terminates unless its setup says otherwise.
    ''' </summary>
    Private _RunAndTerminate As Boolean = True
    Private _DoMouseEvents As Boolean = False
    Private _DoKeyboardEvents As Boolean = False
    Private _SEMouse As SolidEdgeFramework_VALRETIA.Mouse
    Private _HasDialog As Boolean = False
    Private _DialogFloating As Boolean = False
    Friend Sub New(ByVal id As Integer, ByVal parent As ClsToolCommands)
        _CommandID = id
        _Parent = parent
    End Sub
    Friend ReadOnly Property CommandID As Integer
        Get
            Return _CommandID
        End Get
    End Property
    Friend ReadOnly Property Parent As ClsToolCommands
        Get
            Return _Parent
        End Get
    End Property

    Friend Property ToolSteps As CommandSteps
        Get
            Return _ToolSteps
        End Get
        Set(value As CommandSteps)
            _ToolSteps = value
        End Set
    End Property
    ' If true the command runs and after termination the next command can be selected
    Friend Property RunAndTerminate As Boolean
        Get
            Return _RunAndTerminate
        End Get
        Set(value As Boolean)
            _RunAndTerminate = value
        End Set
    End Property
    'MouseEvents and KeyboardEvents
    Friend Property DoMouseEvents As Boolean
        Get
            Return _DoMouseEvents
        End Get
        Set(value As Boolean)
            _DoMouseEvents = value
        End Set
    End Property
    Friend Property DoKeyboardEvents As Boolean
        Get
            Return _DoKeyboardEvents
        End Get
        Set(value As Boolean)
            _DoKeyboardEvents = value
        End Set
    End Property

    Friend Property Dialog As Form
        Get
            Return _Dialog
        End Get
        Set(value As Form)
            _Dialog = value
            ' Assigning a form sets HasDialog to true, and assigning Nothing sets it to false,
            ' keeping the two in step.
            _HasDialog = Not (_Dialog Is Nothing)
        End Set
    End Property
    Friend Property SEMouse As SolidEdgeFramework_VALRETIA.Mouse
        Get
            Return _SEMouse
        End Get
        Set(value As SolidEdgeFramework_VALRETIA.Mouse)
            _SEMouse = value
        End Set
    End Property
    ''' <summary>
    ''' This setter can override the value derived from Dialog. To keep both consistent, assign
    ''' Dialog first and set HasDialog afterwards only when it must differ.
    ''' </summary>
    Friend Property HasDialog As Boolean
        Get
            Return _HasDialog
        End Get
        Set(value As Boolean)
            _HasDialog = value
        End Set
    End Property

    Friend Property DialogFloating As Boolean
        Get
            Return _DialogFloating
        End Get
        Set(value As Boolean)
            _DialogFloating = value
        End Set
    End Property


End Class
