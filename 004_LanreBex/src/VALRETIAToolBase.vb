Imports SolidEdgeFramework_VALRETIA
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports VALRETIA.Framework.Classes

''' <summary>
''' Shared constants and helpers for the tool: dialog docking and placement, version parsing, status
''' bar access, language folder, registry path and COM release.
''' </summary>
Module ToolBase

    ''' <summary>
    ''' CheckSEVersion compares this with the first dot-separated part of Application.Version, and
    ''' RegistryPath puts it into the key. MY_SE_VERSION_STR must hold the same number.
    ''' </summary>
    Public Const MY_SE_VERSION As Integer = 107
    Public Const MY_SE_VERSION_STR As String = "107"   ' for dll name

    Public Const MY_TOOL_INDEX As Integer = 4
    Public Const MY_SHORT_NAME As String = "ClsTab"
    Public Const MY_NAME As String = "Passmaßtabelle"
    Public Const MY_DESC As String = "Erzeugt eine Tabelle der Passungen auf der Zeichnung"
    Public Const MY_TOOL_UID As String = "{E09F1CA6-8902-413e-A2F4-EEC3C46D4392}"
    Public Const MY_TOOL_DEFAULT_LANGUAGE As String = "de-DE"

    Public Const LOG_FILE_NAME As String = "ClsTab.log"

    ''' <summary>
    ''' Must match the CommandId values, the two-entry command arrays in VALRETIATool and the size
    ''' of the TCInfos array. StartCommand ignores any index at or above this count.
    ''' </summary>
    Public Const MY_TOOL_COMMAND_COUNT As Integer = 2

    Public Const TABLE_LAYER_NAME As String = "Passmaß"
    ''' <summary>
    ''' FORM_DEF_X also serves as the margin that GetFormAppPosition cuts from the right and bottom
    ''' of the application window.
    ''' </summary>
    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

    '---------------- dialog position default values
    '   Globals
    Private TopDelta, LeftDelta As Integer

    ''' <summary>
    ''' The field order and the 32-bit fields follow the Win32 RECT layout, because GetWindowRect
    ''' fills this structure by reference.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

    ''' <summary>
    ''' These values are the indexes used in TCInfos and in the command text arrays.
    ''' </summary>
    Public Enum CommandId
        RefreshTable = 0
        TableProperties = 1
    End Enum

    ''' <summary>
    ''' Passing 0 as the new parent makes the form a top-level window (floating). Passing the
    ''' application handle docks it inside the application.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    End Function

    ''' <summary>
    ''' Returns 0 on failure. The rectangle is in screen coordinates.
    ''' </summary>
    Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

    '   create the command infos and assign the steps and dialogs
    Public Sub InitCommandList(ByVal TCInfos() As ToolCommandInfo, ByVal TCommands As ClsToolCommands)
        Dim i As Integer

        ' TCInfos must already have at least MY_TOOL_COMMAND_COUNT slots, or this loop throws.
        For i = 0 To MY_TOOL_COMMAND_COUNT - 1
            TCInfos(i) = New ToolCommandInfo(i, TCommands)
        Next

        ' With this set, GetUpdatedUICommand asks GetActivation for each command instead of always
        ' reporting it as enabled.
        TCommands.TestActivation = True

        ' Command 0 redraws the table and ends right after its steps.
        TCInfos(0).ToolSteps = New Command0Steps
        TCInfos(0).RunAndTerminate = True

        ' Command 1 stays active with its dialog and does not take mouse events.
        TCInfos(1).ToolSteps = New Command1Steps
        TCInfos(1).RunAndTerminate = False
        TCInfos(1).Dialog = New frmMain
        TCInfos(1).DoMouseEvents = False
        ' Gives the dialog its own command info.
        CType(TCInfos(1).Dialog, frmMain).MyTCommandInfo = TCInfos(1)
    End Sub

    '   changing between modal an modeless
    '       No : change only between floating and non Floating
    '       Yes: additionally change between moadlesss and modal
    '           depending on ModelessForm
    Public Sub SetFormMode(ByRef ThisForm As Form, ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, _
                            ByVal Change As Boolean, ByVal FrmFloating As Boolean, _
                            ByRef FrmLeft As Integer, ByRef FrmTop As Integer)

        ' FrmFloating is the target state. Change is True when the state switches now, so the
        ' current location is captured first. FrmLeft and FrmTop are in/out: screen coordinates
        ' when floating, coordinates relative to the application when docked.
        If FrmFloating Then
            If Change Then
                '   form was not floating before => remember location and change to floating
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            Else
                '   form was floating before => ignore location
            End If
            '       this is the same, fon non modal and modal form
            SetParent(ThisForm.Handle.ToInt32, 0)

            '   Is the form location on the screen?
            GetFormScreenPosition(FrmLeft, FrmTop)
            ' (0,0) is the "not visible" marker, so a form stored at exactly 0,0 also moves to the
            ' default position.
            If FrmLeft = 0 And FrmTop = 0 Then
                '   no, then set default position
                FrmLeft = FORM_DEF_X
                FrmTop = FORM_DEF_Y
            End If

            '   set form to the new location
            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft

        Else
            ' Without an application nothing changes: the form keeps its parent and FrmLeft and
            ' FrmTop come back unchanged.
            If Not (SEAppl Is Nothing) Then
                If Change Then
                    '   was floating => location has to be stored
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                Else
                    '   form was non floating => do nothing
                End If

                '       this is the same, fon non modal and modal form
                SetParent(ThisForm.Handle.ToInt32, SEAppl.hWnd)

                ' Only when docked to docked is the stored relative location checked against the
                ' application window.
                If Not Change Then
                    '   Is the form location withing the app?
                    GetFormAppPosition(SEAppl, FrmLeft, FrmTop)

                    If FrmLeft = 0 And FrmTop = 0 Then
                        '   no, then set default position
                        FrmLeft = FORM_DEF_X
                        FrmTop = FORM_DEF_Y
                    End If
                End If
                '   set form to the new/old location
                ThisForm.Top = FrmTop
                ThisForm.Left = FrmLeft

                '   store the delta between app and form locaction in the first call
                TopDelta = FrmTop - ThisForm.Top
                ' These are the difference between the requested and the actual location right
                ' after setting it. GetCurrentLocation adds them back so a docked location
                ' round-trips.
                LeftDelta = FrmLeft - ThisForm.Left

                ' On switching from floating, the screen location is converted, checked again, and
                ' the position the form really took is returned.
                If Change Then
                    Dim iTmpTop, iTmpLeft As Integer

                    '   conver the position of the floating form to the position in the appication
                    iTmpTop = (FrmTop + TopDelta)
                    iTmpLeft = (FrmLeft + LeftDelta)

                    '   get the position in the app
                    GetFormAppPosition(SEAppl, iTmpLeft, iTmpTop)

                    If iTmpLeft = 0 And iTmpTop = 0 Then
                        ' outside the app, then set to default position
                        iTmpLeft = FORM_DEF_X
                        iTmpTop = FORM_DEF_Y
                    End If
                    '   set the new position
                    ThisForm.Top = iTmpTop
                    ThisForm.Left = iTmpLeft

                    '   return the location values
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top

                Else

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the location in the form SetFormMode expects. The docked case uses the deltas from
    ''' the last docked SetFormMode call, which are 0 before any such call.
    ''' </summary>
    Public Sub GetCurrentLocation(ByRef ThisForm As Form, ByVal FrmFloating As Boolean, _
                            ByRef FrmLeft As Integer, ByRef FrmTop As Integer)

        If FrmFloating Then
            '   take the absolute values
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            '   convert real value to value relative to app
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If
    End Sub

    '===========================================================================
    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle

        ' Get the bounds of the specified window.
        Dim win_rect As New RECT

        ' On failure this yields an empty rectangle, which GetFormAppPosition treats as "outside".
        ' Example: RECT 100,50,900,650 gives Rectangle(100,50,800,600).
        If GetWindowRect(WinHandle, win_rect) = 0 Then
            GetWindowRectangle = New Rectangle()
        Else
            ' Copy the result into a Rectangle.
            GetWindowRectangle = New Rectangle( _
                win_rect.Left, win_rect.Top, _
                win_rect.Right - win_rect.Left, _
                win_rect.Bottom - win_rect.Top)
        End If
    End Function
    '-----------------------------------
    '   Check whether the form is complete or partialy on the screen
    '       using the right upper poin of the form
    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)

        ' Only the single point (xPos, yPos) is tested. A form whose point lies on any screen
        ' counts as visible even if most of it is off screen.
        Dim FormScreenPos As New Point(xPos, yPos)
        Dim OneScreen As Screen
        Dim MyScreen As Boolean

        MyScreen = False
        For Each OneScreen In System.Windows.Forms.Screen.AllScreens
            If OneScreen.Bounds.Contains(FormScreenPos) Then
                MyScreen = True
            End If
        Next

        If Not MyScreen Then
            '   no, then set default position
            xPos = 0
            yPos = 0
        End If
    End Sub

    '-----------------------------------
    '   Check whether the form is complete or partialy withing the SE window
    '       using the right upper poin of the form
    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)
        ' The relative position is shifted by fixed offsets plus the window origin before the
        ' test. Example: app at (100,50) and relative (10,120) give the point (114,235).
        Dim myRect As System.Drawing.Rectangle = GetWindowRectangle(oApp.hWnd)
        Dim FormAppPos As New Point(xPos + 4 + myRect.Left, yPos + 65 + myRect.Top)

        ' Width and height both 0 means GetWindowRect failed.
        If myRect.Width = 0 And myRect.Height = 0 Then
            xPos = 0
            yPos = 0
        Else
            '   ribbon is included in GetWindowRectangle
            '       The ribon should nor cover the table when the tool is started
            '       because the table is dockwd in SE under the ribbon
            '       There when will be a gap beetwenn form and app when docked to the right
            '       The following values have to be fixed when SE and MS change the
            '       layout or outlook of the ribbon
            If myRect.Width > FORM_DEF_X Then
                myRect.Width -= FORM_DEF_X
            End If
            If myRect.Height > FORM_DEF_X Then
                myRect.Height -= FORM_DEF_X
            End If

            If Not myRect.Contains(FormAppPos) Then
                xPos = 0
                yPos = 0
            End If
        End If
        myRect = New System.Drawing.Rectangle
        FormAppPos = New System.Drawing.Point
    End Sub

    Friend Function GetSEMPVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Integer
        Dim VerString() As String
        Dim iVersion As Integer

        'here we get the string defining the version
        '   for example: "V113.13.8.9"
        'the next parts are: build build minor
        '   "V113.13.8.9"
        '   Major Version 13
        '   Service Pack 8
        '   Minor version (internal name) .9

        VerString = Appl.Version.Split(CChar("."))

        ' Returns the third dot-separated part as a number, for example 8 from "x.y.8.z". Returns
        ' -1 when there are fewer than three parts or that part is not numeric.
        If VerString.Length >= 3 Then
            Try
                iVersion = CInt(VerString(2))
            Catch ex As Exception
                Return -1
            End Try
        Else
            Return -1
        End If

        Return iVersion
    End Function

    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        ' Errors are swallowed, so a failed status bar update never stops a command.
        Try
            SEAppl.StatusBar = text
        Catch ex As Exception

        End Try
    End Sub

    Friend Function GetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application) As String
        ' Returns "" when reading the status bar fails.
        GetStatusBar = ""
        Try
            GetStatusBar = SEAppl.StatusBar
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Every DummyLogging method is empty, so logging calls have no effect.
    ''' </summary>
    Friend g_logging As New DummyLogging

    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        Dim oInfo As System.IO.DirectoryInfo
        Dim Dir As String
        GetLanguageSource = ""

        oInfo = New System.IO.DirectoryInfo(Startpath)
        ' A start folder named "tools" (any case) looks for Languages beside it in the parent
        ' folder; any other folder looks inside itself. Example: ...\Tools gives ...\Languages.
        If (oInfo.Name.ToLower = "tools") Then Dir = oInfo.Parent.FullName Else Dir = oInfo.FullName

        Dir = Dir & "\Languages"

        GetLanguageSource = Dir

        oInfo = Nothing
    End Function

    '   This function returns the registry path under HKEY_LOCAL_MACHINE\SOFTWARE\
    '       this string is used for local and global initialisation, variables, parameters ...
    Friend Function RegistryPath() As String
        ' Example: "VALRETIA\SE Tools\Version 107\Tools\ClsTab".
        RegistryPath = "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\" & MY_SHORT_NAME
    End Function
    '   -----
    '   return a short, unique object type (1 byte) in SolidEdge
    '   interface: element object of the end :: any SE object (in general)
    '   return: short integer of the SE object type
    '   example: in an interface defined by the objects plane and solid (sfwPlane is 0 and sfwSolid is 1)
    '            a plane will return a 0 a solid a 1
    '
    Friend Function GetSEObjectCOMType(ByRef SEObject As Object) As Integer
        Try
            ' Late-bound read of the COM "Type" property. Any failure returns 0, which cannot be
            ' told apart from a real type 0.
            GetSEObjectCOMType = SEObject.GetType().InvokeMember("Type", BindingFlags.GetProperty, _
                                     Nothing, SEObject, Nothing)
        Catch ex As Exception
            'actually nothing to do when there is an error but dummy routet to buy time
            GetSEObjectCOMType = 0
        End Try
    End Function

    '   -----
    '   releases a COM object
    '   no value will be returned because (for now) there is no return value
    '   COM object = object: any COM object (like application object, document object, a solid, a surface)
    Friend Sub ReleaseCOM(ByVal this As Object)
        ' this is ByVal, so clearing it affects only the local copy. Callers must drop their own
        ' reference.
        If this IsNot Nothing Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub

    '   -----------------
    '   class definition and object for dummy logging (these empty functions will be called)
    Friend Class DummyLogging
        Friend LoggingModule As String
        '   determine the indent level by counting the calls of IndentLog (+1)
        '       and UnindentLog (-1)
        Friend Sub IndentLog()
        End Sub
        '   see IndentLog()
        Friend Sub UnindentLog()
        End Sub
        '   write message to the logging area in SE
        Friend Sub WriteLog(ByVal msg As String)
        End Sub
        '   write message and level to the logging area in SE
        '   Dialog box: use Ok / Cancel or Yes / No
        Friend Sub WriteLog(ByVal m As String, ByVal l As Integer, ByVal msg As String)
        End Sub
        '   write message and level to the logging area in SE
        Friend Sub WriteLog(ByVal l As Integer, ByVal msg As String)
        End Sub
    End Class
End Module

'**********************************************************************
Friend Class Command0Steps
    Inherits CommandSteps


    '   start the command
    '       create all variables
    '       add a sink if you want to handle the interface events
    '       AddHandler .Application.sfwFileBeforeSave, AddressOf SEApplicationEvents_sfwFileBeforeSaveEventHandler
    '       you have to remove the sink in the Terminate handler (when the command ends)
    '       using the RemoveHandler statement
    Friend Overrides Function InitFunctionSteps(ByVal TCInfo As ToolCommandInfo) As CommandStepsResult
        ' The base decides whether the command may run; only ContinueCommand goes on.
        InitFunctionSteps = MyBase.InitFunctionSteps(TCInfo)

        If InitFunctionSteps = CommandStepsResult.ContinueCommand Then
            Dim Tab As TolTableProperties
            Dim SaveLoc As TolTabelle.PasTabSaveLocation
            Dim TmpTab As TolTableProperties

            ' Outside draft documents nothing is drawn and the status bar is left alone.
            If TCInfo.Parent.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
                TolTabelle.InitObjects(TCInfo.Parent)
                ' On a sheet that is not allowed no table is drawn, but the status bar is still
                ' cleared.
                If TolTabelle.IsSheetAllowedForPMTable = True Then
                    Tab = TolTabelle.GetSavedPassTabAttributes(SaveLoc)
                    ' With no saved attributes, global preferences win over user ones. The
                    ' corrected copy is saved before drawing.
                    If SaveLoc = TolTabelle.PasTabSaveLocation.NotFound Then
                        '       no table: short term select from regestry and tabel on sheet
                        '           if it exists - shall up, not down
                        If TCInfo.Parent.Options.HasGlobalPrefs Then
                            TmpTab = TCInfo.Parent.Options.GlobalTableAttributes.ShallowCopy
                        Else
                            TmpTab = TCInfo.Parent.Options.UserTableAttributes.ShallowCopy
                        End If
                        '   might come from a dialog
                        TolTabelle.CorrectColWidths(TmpTab, TCInfo.Parent.SETable.HeaderTexts)
                        TolTabelle.CorrectRowHeight(TmpTab)
                        TolTabelle.SavePassTabAttributes(TmpTab, False)
                    Else
                        TmpTab = Tab.ShallowCopy
                    End If

                    ' Draws with either the stored attributes or the freshly corrected defaults.
                    TolTabelle.PasTab_Zeichnen(TCInfo.Parent, TmpTab, Nothing)
                End If

                '   ClearStatusBar
                _StatusText = ""
                SetStatusBar(TCInfo.Parent.SEApplication, _StatusText)
            End If
        Else
            'Return value is CommandStepsResult.AbortCommand.
            '   the next step will be called
            '       this means: do not sink any events
        End If
    End Function

    ''' <summary>
    ''' Order kept: clear the status bar, deactivate, release the table objects, and call the base
    ''' last, because the base removes the sinks and the dialog.
    ''' </summary>
    Friend Overrides Sub TerminateFunction()
        With TCommandInfo.Parent
            '   clear status bar in all cases
            _StatusText = ""
            SetStatusBar(.SEApplication, _StatusText)

            MyBase.DeactivateFunction() 'the classtab is activated => each command remove the ribbon
            '   remove the shared variables, sinks and form
            '   these, command specific routines
            TolTabelle.ReleaseObjects()

            '       The default function releases and removes the standard sinks the dialog:
            '       (All interface events, commandbar creator, message filter)
            MyBase.TerminateFunction()
        End With
    End Sub
End Class

Friend Class Command1Steps
    Inherits CommandSteps

    ''' <summary>
    ''' Attributes prepared by InitFunctionSteps for this command.
    ''' </summary>
    Friend Property TabAttributes As TolTableProperties

    '   Start the command
    '       if you want to sink interface events:
    '           AddHandler MyCommand.Parent.SEApplication.sfwFileBeforeSave, AddressOf MyCommand.SEApplicationEvents_sfwFileBeforeSaveEventHandler
    '       you'd better add the sink here in order to be able remove it automatically
    Friend Overrides Function InitFunctionSteps(ByVal TCInfo As ToolCommandInfo) As CommandStepsResult
        InitFunctionSteps = MyBase.InitFunctionSteps(TCInfo)

        If InitFunctionSteps = CommandStepsResult.ContinueCommand Then
            '       Code controlled with next/cancel button
            Dim Tab As TolTableProperties
            Dim SaveLoc As TolTabelle.PasTabSaveLocation

            ' Non-draft documents skip the preparation but still return ContinueCommand.
            If TCInfo.Parent.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
                TolTabelle.InitObjects(TCInfo.Parent)
                If TolTabelle.IsSheetAllowedForPMTable = True Then
                    Tab = TolTabelle.GetSavedPassTabAttributes(SaveLoc)

                    ' Unlike command 0, nothing is saved to the drawing here. The corrected copy
                    ' goes into the user options instead.
                    If SaveLoc = TolTabelle.PasTabSaveLocation.NotFound Then
                        '       no table: short term select from regestry and tabel on sheet
                        '           if it exists - shall up, not down
                        If TCInfo.Parent.Options.HasGlobalPrefs Then
                            TabAttributes = TCInfo.Parent.Options.GlobalTableAttributes.ShallowCopy
                        Else
                            TabAttributes = TCInfo.Parent.Options.UserTableAttributes.ShallowCopy
                        End If
                        '   the attributes might come from a dialog
                        TolTabelle.CorrectColWidths(TabAttributes, TCInfo.Parent.SETable.HeaderTexts)
                        TolTabelle.CorrectRowHeight(TabAttributes)
                        ' _TabAttributes is the backing field of TabAttributes.
                        TCInfo.Parent.Options.UserTableAttributes = _TabAttributes.ShallowCopy
                    Else
                        TabAttributes = Tab.ShallowCopy
                    End If
                Else
                    ' A sheet that is not allowed aborts the command before any dialog work.
                    MsgBox("BG Sheet not allowed")
                    'Return value is CommandStepsResult.AbortCommand.
                    '   see behind "End If"
                    Return CommandStepsResult.AbortCommand
                End If
            Else
                'Return value is CommandStepsResult.ContinueCommand.
                '   the next step will be called
            End If
        Else
            'Return value is CommandStepsResult.AbortCommand.
            '   the next step will be called
            '       this means: do not sink any events
        End If
    End Function

    ''' <summary>
    ''' Same shutdown order as Command0Steps, with the base call last.
    ''' </summary>
    Friend Overrides Sub TerminateFunction()
        With TCommandInfo.Parent
            '
            _StatusText = ""
            SetStatusBar(.SEApplication, _StatusText)

            MyBase.DeactivateFunction() 'the classtab is activated => each command remove the ribbon
            '   remove the shared variables, sinks and form
            '   these, command specific routines
            TolTabelle.ReleaseObjects()

            '       The default function releases and removes the standard sinks the dialog:
            '       (All interface events, commandbar creator, message filter)
            MyBase.TerminateFunction()
        End With
    End Sub

End Class
