' Shared helpers for the add-in: constants that identify the tool, setup of its private options,
' and placement of a tool form either floating on the desktop or parented into the host
' application window. SetFormMode places the form and records TopDelta and LeftDelta, which
' GetCurrentLocation later adds back, so a docked form must pass through SetFormMode before its
' location is read. Saved positions are checked by GetFormScreenPosition or GetFormAppPosition,
' which reset them to 0,0 when out of range, and SetFormMode then puts in FORM_DEF_X and
' FORM_DEF_Y. The remaining helpers parse the host version, locate language files and release COM
' objects.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeConstants_VALRETIA
Imports RefSymUtils_VALRETIA
Imports System.Runtime.InteropServices
Imports VALRETIATool
Imports CollSymUtils_VALRETIA
Imports GridUtils_VALRETIA
Imports System.IO

Module ToolBase
#Region "Public Consts"
    Public Const MY_SE_VERSION As Integer = 107
    Public Const MY_SE_VERSION_STR As String = "107 ' for Options"
    Public Const MY_TOOL_INDEX As Integer = 1
    Public Const MY_SHORT_NAME As String = "DimEd"
    Public Const MY_NAME As String = "Bemaßungseditor"
    Public Const MY_DESC As String = "Sonderdarstellungen von Bemaßungen einfach verändern"
    Public Const MY_TOOL_UID As String = "{E4BCB700-2476-40d2-8B57-9B8AB3C25F4E}"
    Public Const MY_TOOL_DEFAULT_LANGUAGE = "de-DE"
    Public Const LOG_FILE_NAME As String = "DimEd.log"
    Public Const MY_TOOL_COMMAND_COUNT As Integer = 1
#End Region

    Private Const PRIVATE_REG_SUB_PATH As String = "Software\VALRETIA\SE Tools\Version " & MY_SE_VERSION_STR & "\Tools"
    Private Const PRIVATE_CONFIG_FILE_SUB_PATH As String = "VALRETIA\VALRETIA_Tools"

    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

    Private TopDelta As Integer, LeftDelta As Integer

    Public Sub InitToolOptions(ByVal Opt As VALRETIA.Framework.Config.ProgramOptions)

        Opt.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.ConfigFile

        Dim ConfigPath As String

        If Opt.PrivateOptType = VALRETIA.Framework.Config.ProgramOptions.OptTypePrivate.Registry Then
            Opt.PrivatePath = PRIVATE_REG_SUB_PATH
            ConfigPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), PRIVATE_CONFIG_FILE_SUB_PATH)
        Else
            Opt.PrivatePath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), PRIVATE_CONFIG_FILE_SUB_PATH)
            ConfigPath = Opt.PrivatePath
        End If

        Opt.AddPrivateOption(New ToolPrivateProperties)

        Opt.InitializePrivate()

    End Sub

    ''' <summary>
    ''' Places ThisForm and writes the final position back through FrmLeft and FrmTop. With Change =
    ''' True the form is already open and its current location carries over into the new mode; with
    ''' Change = False a saved position is applied to a form.
    ''' </summary>
    Public Sub SetFormMode(ByRef ThisForm As System.Windows.Forms.Form, _
                                ByRef SEAppl As Application,
                                ByVal Change As Boolean,
                                ByVal FrmFloating As Boolean,
                                ByRef FrmLeft As Integer,
                                ByRef FrmTop As Integer)

        If FrmFloating = True Then

            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If

            ' A parent handle of 0 detaches the form so it floats on the desktop.
            SetParent(ThisForm.Handle.ToInt32, 0)

            GetFormScreenPosition(FrmLeft, FrmTop)

            ' Exactly 0,0 counts as unset, so a saved 3000,200 that lies on no screen, or a real
            ' placement at the origin, both end at the default 10,120.
            If FrmLeft = 0 And FrmTop = 0 Then FrmLeft = FORM_DEF_X : FrmTop = FORM_DEF_Y

            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft

        Else

            If Not SEAppl Is Nothing Then

                If Change Then
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If

                SetParent(ThisForm.Handle.ToInt32, SEAppl.hWnd)

                If Not Change Then
                    GetFormAppPosition(SEAppl, FrmLeft, FrmTop)
                    If FrmLeft = 0 And FrmTop = 0 Then FrmLeft = FORM_DEF_X : FrmTop = FORM_DEF_Y
                End If

                ThisForm.Top = FrmTop
                ThisForm.Left = FrmLeft

                ' Records the difference between the requested and the applied position right
                ' after assignment; GetCurrentLocation adds it back so the reported position
                ' matches the requested one.
                TopDelta = FrmTop - ThisForm.Top
                LeftDelta = FrmLeft - ThisForm.Left

                ' When an open form is switched into docked mode, the carried-over position plus
                ' the deltas is checked against the host window, falls back to 10,120 if rejected,
                ' and is both applied and returned through FrmLeft and FrmTop.
                If Change Then
                    Dim TestX As Integer
                    Dim TestY As Integer
                    TestY = FrmTop + TopDelta
                    TestX = FrmLeft + LeftDelta
                    GetFormAppPosition(SEAppl, TestX, TestY)
                    If TestX = 0 And TestY = 0 Then TestX = FORM_DEF_X : TestY = FORM_DEF_Y
                    ThisForm.Top = TestY
                    ThisForm.Left = TestX
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads the position to be saved; in docked mode the deltas from the last docked SetFormMode
    ''' are added, and they stay 0 until such a call has run.
    ''' </summary>
    Public Sub GetCurrentLocation(ByRef ThisForm As System.Windows.Forms.Form,
                                    ByVal FrmFloating As Boolean,
                                    ByRef FrmLeft As Integer,
                                    ByRef FrmTop As Integer)

        If FrmFloating Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If

    End Sub

    ''' <summary>
    ''' Keeps xPos,yPos only if that point lies inside the bounds of at least one attached screen;
    ''' otherwise sets both to 0.
    ''' </summary>
    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)

        Dim pt As System.Drawing.Point = New System.Drawing.Point(xPos, yPos)
        Dim OnScreen As Boolean = False
        For Each Scr As System.Windows.Forms.Screen In System.Windows.Forms.Screen.AllScreens
            If Scr.Bounds.Contains(pt) Then OnScreen = True
        Next
        If Not OnScreen Then xPos = 0 : yPos = 0

    End Sub


    ''' <summary>
    ''' The point tested is the position shifted by 4 and 65 and by the window's top-left corner.
    ''' Example: a window at 100,50 sized 800x600 and a position of 20,30 give the point 124,145;
    ''' the rectangle, shrunk to 790x590, contains it, so the position is kept, while 900,30 gives x
    ''' 1004 and is reset to 0,0. A zero-size rectangle also resets it.
    ''' </summary>
    Private Sub GetFormAppPosition(ByRef oApp As Application,
                                    ByRef xPos As Integer,
                                    ByRef yPos As Integer)

        Dim AppRect As System.Drawing.Rectangle = GetWindowRectangle(oApp.hWnd)

        Dim FormPoint As System.Drawing.Point = New System.Drawing.Point(xPos + 4 + AppRect.Left, yPos + 65 + AppRect.Top)

        If AppRect.Width = 0 And AppRect.Height = 0 Then
            xPos = 0
            yPos = 0
        Else
            If AppRect.Width > FORM_DEF_X Then AppRect.Width = AppRect.Width - FORM_DEF_X
            If AppRect.Height > FORM_DEF_X Then AppRect.Height = AppRect.Height - FORM_DEF_X

            If Not AppRect.Contains(FormPoint) Then xPos = 0 : yPos = 0
        End If

        AppRect = Nothing : FormPoint = Nothing

    End Sub

    ''' <summary>
    ''' Turns the Win32 edges into position and size; on failure returns the default Rectangle,
    ''' whose zero width and height GetFormAppPosition checks for.
    ''' </summary>
    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As System.Drawing.Rectangle

        Dim Rc As RECT

        If GetWindowRect(WinHandle, Rc) = 0 Then
            Return Nothing
        Else
            Return New System.Drawing.Rectangle(Rc.Left, Rc.Top, Rc.Right - Rc.Left, Rc.Bottom - Rc.Top)
        End If

    End Function

#Region "Structures"

    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

#End Region

#Region "Win-API"

    Private Declare Auto Function SetParent Lib "user32.dll" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    Private Declare Function GetWindowRect Lib "user32.dll" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

#End Region


#Region "Helper Routines..."

    ''' <summary>
    ''' Returns the third dot-separated part of the host version as a number. Example: "107.0.12"
    ''' gives 12, "107.0" gives -1, and "107.0.x" fails CInt and gives -1.
    ''' </summary>
    Friend Function GetSEMPVersion(ByVal Appl As SolidEdgeFramework_VALRETIA.Application) As Integer

        'SE - Versionierung: Für die MP-Versionierung ist die 3. Zahl der Versionsnummer zuständig: 204(.5)...

        Dim SeVersion As String = Appl.Version
        Dim Sep() As Char = {"."c}
        Dim Stg() As String = SeVersion.Split(Sep)

        Dim RC As Integer

        If Stg.Length >= 3 Then
            Try
                RC = CInt(Stg(2))
            Catch exc As System.Exception
                RC = -1
            End Try
        Else
            Return -1
        End If

        Return RC

    End Function

    ''' <summary>
    ''' Steps up one level when the folder is named tools in any letter case. Example: C:\App\Tools
    ''' gives C:\App\Languages, while C:\App\Bin gives C:\App\Bin\Languages.
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String

        Dim Ini As IO.DirectoryInfo = New IO.DirectoryInfo(Startpath)

        Dim LangPath As String

        If Ini.Name.ToLower = "tools" Then
            LangPath = Ini.Parent.FullName
        Else
            LangPath = Ini.FullName
        End If

        LangPath = LangPath + "\Languages"

        Ini = Nothing

        Return LangPath

    End Function

    Friend Function RegistryPath() As String

        Dim Path As String = "VALRETIA\SE Tools\Version " & MY_SE_VERSION & "\Tools\" & MY_SHORT_NAME

        Return Path

    End Function

    Friend Sub ReleaseCOM(ByVal [this] As Object)

        If Not [this] Is Nothing Then
            Marshal.ReleaseComObject([this])
            [this] = Nothing
        End If

    End Sub

#End Region

End Module
