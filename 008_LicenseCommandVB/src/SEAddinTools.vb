Imports System.Reflection
Imports VALRETIA.Framework.Text

''' <summary>
''' The SE tools (plug-ins) installed in ToolPath, keyed by tool index. Tools from 100 upward are free tools.
''' </summary>
Public Class SEAddinTools
    Inherits SortedList(Of Integer, SEAddinToolInfo)

    ''' <summary>
    ''' Interfaces are matched by full name through Type.GetInterface, so a plug-in built against
    ''' either interface namespace is found; the V1 tool interface is tried first.
    ''' </summary>
    Private Const INFO_V0 As String = "VALRETIATool.VALRETIAToolInterfaces.IPBUToolInfo"
    Private Const INFO_V1 As String = "VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo"
    Private Const TOOL_V0 As String = "VALRETIATool.VALRETIAToolInterfaces.IPBUTool"
    Private Const TOOL_V1 As String = "VALRETIATool.VALRETIAToolInterfaces1.IPBUTool"

    Private m_ToolPath As String = ""

    ''' <summary>
    ''' Current SE version; switches of version-0 tools are read under it in GetPBUSETools and
    ''' RefreshEnabled, so set it before those calls.
    ''' </summary>
    Public Property SEVersion As Integer
    Public Property ToolErrors As String = ""

    ''' <summary>
    ''' Folder of the tools; "" when the folder does not exist.
    ''' </summary>
    Public Property ToolPath As String
        Get
            Return m_ToolPath
        End Get
        Set(value As String)
            m_ToolPath = If(IO.Directory.Exists(value), value, "")
        End Set
    End Property

    ''' <summary>
    ''' Loads every plug-in DLL in ToolPath, gives each tool Language and reads its information.
    ''' InitializeTools also initializes each tool (version 1 with GlobalPath), OnlyEnabled skips
    ''' switched-off tools. Errors are collected in ToolErrors (texts from NLS when given).
    ''' </summary>
    Public Sub GetPBUSETools(SEApplication As Object, Language As String, NLS As NLS, InitializeTools As Boolean, OnlyEnabled As Boolean, GlobalPath As String)
        Dim RC As Integer

        ' List and errors are reset before the folder check, so a missing folder leaves no tools
        ' and no errors from an earlier call.
        Clear()
        ToolErrors = ""
        If m_ToolPath = "" Then Exit Sub

        For Each DllFile As String In IO.Directory.GetFiles(m_ToolPath, "*.dll")
            Try
                Dim Ass As Assembly
                Dim Types() As Type
                Try
                    ' A native DLL throws BadImageFormatException and is skipped without an error
                    ' entry.
                    Ass = Assembly.LoadFrom(DllFile)
                Catch exBad As BadImageFormatException
                    Continue For ' no .NET assembly (native library)
                End Try
                Try
                    Types = Ass.GetTypes()
                Catch exLoad As ReflectionTypeLoadException
                    ' Keeps the types that did load; the array holds Nothing where a type failed.
                    Types = exLoad.Types.Where(Function(t) t IsNot Nothing).ToArray()
                End Try

                Dim InfoType As Type = Types.FirstOrDefault(Function(t) t.IsClass AndAlso Not t.IsAbstract AndAlso (t.GetInterface(INFO_V1) IsNot Nothing OrElse t.GetInterface(INFO_V0) IsNot Nothing))
                If InfoType Is Nothing Then Continue For
                Dim ToolType As Type = Types.FirstOrDefault(Function(t) t.IsClass AndAlso Not t.IsAbstract AndAlso t.GetInterface(TOOL_V1) IsNot Nothing)
                Dim Info As New SEAddinToolInfo
                If ToolType IsNot Nothing Then
                    Info.ToolInterfaceVersion = 1
                Else
                    ' Version 0 is also recorded when no tool class exists at all; Tool is then
                    ' Nothing, and the tool is listed but never initialized.
                    ToolType = Types.FirstOrDefault(Function(t) t.IsClass AndAlso Not t.IsAbstract AndAlso t.GetInterface(TOOL_V0) IsNot Nothing)
                    Info.ToolInterfaceVersion = 0
                End If

                Info.ToolInfo = Activator.CreateInstance(InfoType)
                ' A class implementing both interfaces, as the test's free tool does, gets one
                ' instance, so the language set on ToolInfo also holds for Tool.
                Info.Tool = If(ToolType Is Nothing, Nothing, If(ToolType Is InfoType, Info.ToolInfo, Activator.CreateInstance(ToolType)))
                ' The calls are late-bound on Object; the tool's own language is read before
                ' SetLanguage overwrites it, and a missing member or a throwing tool ends this DLL
                ' in the Catch.
                Info.DefaultLanguage = Info.ToolInfo.GetLanguage()
                Info.ToolInfo.SetLanguage(Language)
                Info.AssName = Ass.GetName().Name
                Info.VersionString = Diagnostics.FileVersionInfo.GetVersionInfo(DllFile).FileVersion
                Info.ToolName = Info.ToolInfo.GetToolName()
                Info.ToolShortName = Info.ToolInfo.GetToolShortName()
                Info.ToolDescription = Info.ToolInfo.GetToolDescription()
                Info.ToolIndex = Info.ToolInfo.GetToolIndex()
                Info.ToolKey = Info.ToolInfo.GetToolKey()
                Info.ToolSEVersion = Info.ToolInfo.GetToolSEVersion()
                Info.Enabled = SEAddinToolInfo.GetEnabled(Info.ToolShortName, Info.ToolSEVersion, SEVersion)
                ' Switched-off tools are created and asked for their data, but are neither
                ' initialized nor listed.
                If OnlyEnabled AndAlso Not Info.Enabled Then Continue For

                ' The returned Boolean is not looked at, so a tool is listed whatever its
                ' initialization reports.
                If InitializeTools AndAlso Info.Tool IsNot Nothing Then
                    If Info.ToolInterfaceVersion = 1 Then
                        Info.Tool.InitializeToolEx(Language, SEApplication, GlobalPath)
                    Else
                        Info.Tool.InitializeTool(Language, SEApplication)
                    End If
                End If
                ' SortedList.Add throws on an index already present; the Catch reports that DLL
                ' and the tool added first stays.
                Add(Info.ToolIndex, Info)

            Catch ex As Exception
                ' Errors from a tool's constructor arrive wrapped by Activator.CreateInstance, so
                ' the inner message is the tool's own.
                Dim Msg As String = If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message)
                If NLS IsNot Nothing Then
                    ToolErrors = ToolErrors & NLS.GetNLString("ToolsInfo.LoadError", RC, IO.Path.GetFileName(DllFile), Msg) & vbNewLine
                Else
                    ToolErrors = ToolErrors & IO.Path.GetFileName(DllFile) & ": " & Msg & vbNewLine
                End If
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sets each tool's licence state from the licences for SEVersion.
    ''' </summary>
    Public Sub SetToolLicenses(SEVersion As Integer, Licenses As VALRETIATools_Licenses)
        For Each Info As SEAddinToolInfo In Values
            ' Reset first, so a tool with no matching licence stays LicenseNotFound; when several
            ' licences match, the last one decides.
            Info.Licensed = SEAddinToolInfo.LicenseStatus.LicenseNotFound
            For i As Integer = 0 To Licenses.MaxIndex - 1
                If Licenses(i).LicIndex = Info.ToolIndex Then
                    ' The parameter SEVersion, not the property, is compared here; a version-0
                    ' tool such as the free test tool (index 100) never fails on version, so a
                    ' matching licence gives it OK or, for Demo, possibly DateFail.
                    If Info.ToolSEVersion <> 0 AndAlso Info.ToolSEVersion <> SEVersion Then
                        Info.Licensed = SEAddinToolInfo.LicenseStatus.LicenseVersionFail
                    ElseIf Licenses.LicenseForm = "Demo" AndAlso (Now < Licenses.LicenseValidFrom OrElse Now >= Licenses.LicenseValidTo.AddDays(1)) Then
                        Info.Licensed = SEAddinToolInfo.LicenseStatus.LicenseDateFail
                    Else
                        Info.Licensed = SEAddinToolInfo.LicenseStatus.LicenseOK
                    End If
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Reads each tool's switch again.
    ''' </summary>
    Public Sub RefreshEnabled()
        ' Uses the property SEVersion, so switches written by SetEnabled show after this call.
        For Each Info As SEAddinToolInfo In Values
            Info.Enabled = SEAddinToolInfo.GetEnabled(Info.ToolShortName, Info.ToolSEVersion, SEVersion)
        Next
    End Sub

End Class
