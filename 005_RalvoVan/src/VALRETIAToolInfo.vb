' Answers the host's identity queries through IPBUToolInfo, returning the ToolBase constants for
' everything except the name and description, which come from a language file. GetLanguage creates
' the NLS object and loads the default culture only on its first call, while SetLanguage reloads
' on every call. Both go through SetMyLanguage, which also refreshes _ToolName and
' _ToolDescription.
Imports VALRETIA.Framework
Imports VALRETIATool.VALRETIAToolInterfaces
Imports RalvoVan.ToolBase
Imports System.IO

Public Class VALRETIAToolInfo
    Implements IPBUToolInfo

    ''' <summary>
    ''' Returned by GetToolName until a language has been loaded.
    ''' </summary>
    Private _ToolName As String = "Bemaßungseditor"
    Private _ToolDescription As String = MY_DESC

    Private _Nls As VALRETIA.Framework.Text.NLS
    Private _culture As String

    Public Function GetLanguage() As String Implements IPBUToolInfo.GetLanguage

        If _Nls Is Nothing Then
            _Nls = New VALRETIA.Framework.Text.NLS
            _culture = SetMyLanguage(MY_TOOL_DEFAULT_LANGUAGE)
        End If
        Return _culture

    End Function

    Public Sub SetLanguage(ByVal Language As String) Implements IPBUToolInfo.SetLanguage

        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS
        _culture = SetMyLanguage(Language)

    End Sub

    Public Function GetToolShortName() As String Implements IPBUToolInfo.GetToolShortName

        Return MY_SHORT_NAME

    End Function

    Public Function GetToolName() As String Implements IPBUToolInfo.GetToolName

        Return _ToolName

    End Function

    Public Function GetToolDescription() As String Implements IPBUToolInfo.GetToolDescription

        Return _ToolDescription

    End Function

    Public Function GetToolIndex() As Integer Implements IPBUToolInfo.GetToolIndex

        Return MY_TOOL_INDEX

    End Function

    Public Function GetToolKey() As String Implements IPBUToolInfo.GetToolKey

        Return MY_TOOL_UID

    End Function

    Public Function GetToolSEVersion() As Integer Implements IPBUToolInfo.GetToolSEVersion

        Return MY_SE_VERSION
    End Function

#Region "Private..."

    ''' <summary>
    ''' Loads Culture from the Languages folder beside the application and returns the culture
    ''' actually in use. On a load error it retries de-DE unless that was the culture requested, and
    ''' returns an empty string if the retry fails too. A positive RC from a lookup keeps the
    ''' built-in constant for that text.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        _Nls.LangFilePath = ""
        _Nls.AppName = MY_SHORT_NAME

        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture

        Dim LF As String = _Nls.Language

        If _Nls.LastError <> "" Then
            MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, MY_NAME)
            If Culture <> "de-DE" Then
                _Nls.Language = "de-DE"
                If _Nls.LastError <> "" Then
                    MsgBox("Language file error: " & _Nls.LastError, MsgBoxStyle.Exclamation, MY_NAME)
                    LF = ""
                Else
                    LF = "de-DE"
                End If
            End If
        End If

        Dim RC As Integer

        _ToolName = _Nls.GetNLString("VALRETIATool.ToolName", RC)
        If RC > 0 Then _ToolName = MY_NAME

        _ToolDescription = _Nls.GetNLString("VALRETIATool.ToolDesc", RC)
        If RC > 0 Then _ToolDescription = MY_DESC

        Return LF

    End Function

    ''' <summary>
    ''' Shows a message for codes 1 to 3; any other nonzero code shows an empty message. FoundError
    ''' is only ever set to True, so a caller can pass one flag through several checks.
    ''' </summary>
    Friend Shared Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)

        Dim ErrStr As String = ""

        If RC <> 0 Then
            If RC = 1 Then
                ErrStr = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                ErrStr = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                ErrStr = "Value error: " & Tip
            End If
            MsgBox(ErrStr, MsgBoxStyle.Exclamation, MY_NAME)
            FoundError = True
        End If

    End Sub

#End Region


End Class
