Imports System.Collections.ObjectModel
Imports VALRETIATool.VALRETIAToolInterfaces1

''' <summary>
''' A free tool (index 100, interface version 1) with one command, for the tests of the licence window.
''' </summary>
Public Class FreeTestTool
    Implements IPBUToolInfo, IPBUTool

    ''' <summary>
    ''' Set by SetLanguage and InitializeTool, and read only by GetToolName; GetLanguage does not
    ''' use it.
    ''' </summary>
    Private m_Language As String = "en-US"

    ''' <summary>
    ''' Returns a fixed "en-US" whatever SetLanguage was given, and the loader stores it as the
    ''' tool's DefaultLanguage before passing its own language in.
    ''' </summary>
    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage
        Return "en-US"
    End Function
    Public Sub SetLanguage(Language As String) Implements IPBUToolInfo.SetLanguage
        m_Language = Language
    End Sub
    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName
        Return "FreeTest"
    End Function
    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName
        ' Only the exact text "de-DE" picks the German name; any other language, such as "de" or
        ' "en-US", gives the English one, which is how the window's switch to Deutsch shows in the
        ' tool list.
        Return If(m_Language = "de-DE", "Freies Testtool", "Free test tool")
    End Function
    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription
        Return "Tool of the tests"
    End Function
    ''' <summary>
    ''' The index keys the tool in the loader's sorted list, so another DLL with index 100 would
    ''' fail to be added and be reported as a load error.
    ''' </summary>
    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex
        Return 100
    End Function
    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey
        Return "{00000000-0000-0000-0000-000000000100}"
    End Function
    ''' <summary>
    ''' 0 means the tool fits every SE version: its switch is kept under the current version and its
    ''' licence never fails on version.
    ''' </summary>
    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion
        Return 0
    End Function

    Public Function InitializeTool(Language As String, ByRef SEApplication As Object) As Boolean Implements IPBUTool.InitializeTool
        m_Language = Language
        Return True
    End Function
    ''' <summary>
    ''' The loader calls this form for interface version 1 tools; GlobalPath is not used, so it ends
    ''' just as InitializeTool does.
    ''' </summary>
    Public Function InitializeToolEx(Language As String, ByRef SEAppl As Object, GlobalPath As String) As Boolean Implements IPBUTool.InitializeToolEx
        Return InitializeTool(Language, SEAppl)
    End Function
    Public Function TerminateTool() As Boolean Implements IPBUTool.TerminateTool
        Return True
    End Function
    ''' <summary>
    ''' The command methods below ignore their index, so command 0 gets the same texts any other
    ''' index would.
    ''' </summary>
    Public Function GetCommandCount() As Integer Implements IPBUTool.GetCommandCount
        Return 1
    End Function
    Public Function GetCommandText(i As Short) As String Implements IPBUTool.GetCommandText
        Return "Test command"
    End Function
    Public Function GetCommandDescription(i As Short) As String Implements IPBUTool.GetCommandDescription
        Return "Runs the test"
    End Function
    Public Function GetCommandStatusBar(i As Short) As String Implements IPBUTool.GetCommandStatusBar
        Return "Test status text"
    End Function
    Public Function GetCommandGroup(i As Short) As String Implements IPBUTool.GetCommandGroup
        Return "Tests"
    End Function
    Public Function GetCommandIconFile(i As Short) As String Implements IPBUTool.GetCommandIconFile
        Return "test.bmp"
    End Function
    Public Function GetCommandStyle(i As Short) As Integer Implements IPBUTool.GetCommandStyle
        Return 0
    End Function
    Public Function GetHelpContext(i As Short) As Integer Implements IPBUTool.GetHelpContext
        Return 0
    End Function
    Public Function GetHelpFile(i As Short) As String Implements IPBUTool.GetHelpFile
        Return ""
    End Function
    Public Sub SetHelpFile(HelpFile As String) Implements IPBUTool.SetHelpFile
    End Sub
    Public Sub StartCommand(CmdIndex As Short, ByRef SEDocument As Object) Implements IPBUTool.StartCommand
    End Sub
    Public Function GetUpdatedUICommand(i As Short) As Integer Implements IPBUTool.GetUpdatedUICommand
        Return 1
    End Function
    ''' <summary>
    ''' A new empty collection on each call.
    ''' </summary>
    Public Function GetEnvironmentCommands(EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        Return New Collection(Of Integer)
    End Function
End Class
