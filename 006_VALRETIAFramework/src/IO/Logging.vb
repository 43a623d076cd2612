Imports System.IO

Namespace IO

    '*******************************************************************************
    'Class/Module: Logging
    '
    'Description: Generic Standard Logging class to write debugging messages
    '
    'Created: 4.June.2009
    '*******************************************************************************
    'LOGGING Event Levels
    ' Level       Value
    'All                         -1
    'Off                         32767
    'Fatal                        30000
    'Error                        20000
    'Warn                         15000
    'Info                         10000
    'Debug                        5000
    'Trace                        2500
    '*******************************************************************************
    Public Class Logging
        Public Enum LogMethod As Short
            LogDebugOnly = 0
            LogToTextfile = 1
        End Enum


        '****************************************************
        'Variables & Properties
        Private mLogMethod As LogMethod     'single log for all logging method available
        ''' <summary>
        ''' A message is written only when its level is between 0 and this value, inclusive.
        ''' </summary>
        Private mLogLevelMax As Integer = 0              ' Max. logging level 0-5000, 0=no logging
        Private mLogLevel As Integer = 0                 ' Current logging level
        ''' <summary>
        ''' The level given to the latest IndentLog. UnindentLog restores it for the Leave line.
        ''' </summary>
        Private mLogEnterLevel As Integer                ' LevelHistory on Enter
        Private mLogIndent As Short = 0                  ' Logging indention depth
        Private mLogIndentChar As String = "  "          ' Logging indention character
        Private mLogFileName As String = ""              ' textfile for file logging
        Private mLogModule As String = ""                ' Current logging module name
        Private mLogShowIndents As Boolean = False       ' Show the enter/leave indention
        'to store the enter/call variables
        Private mLogModuleStack As New Stack()
        ''' <summary>
        ''' The three stacks are pushed and popped together and must stay the same depth.
        ''' </summary>
        Private mLogLevelStack As New Stack()
        Private mLogEnterLevelStack As New Stack()


        '****************************************************
        '   Public access
        Public Sub New()
            mLogMethod = LogMethod.LogToTextfile
        End Sub
        Public Sub New(ByVal LMethod As LogMethod)
            ' Values above LogToTextfile fall back to file logging. Lower values are kept as
            ' given.
            If LMethod > LogMethod.LogToTextfile Then
                mLogMethod = LogMethod.LogToTextfile
            Else
                mLogMethod = LMethod
            End If
        End Sub
        '****************************************************
        'Property Variable Definitions
        Public Property LoggingMethod() As LogMethod
            Get
                Return mLogMethod
            End Get
            Set(ByVal Value As LogMethod)
                ' LogDebugOnly is kept; any other value gives LogToTextfile and clears the file
                ' name. Set LoggingFilename after this property.
                Select Case Value
                    Case LogMethod.LogDebugOnly
                        mLogMethod = LogMethod.LogDebugOnly
                    Case LogMethod.LogToTextfile
                        mLogMethod = LogMethod.LogToTextfile
                        mLogFileName = ""
                    Case Else
                        mLogMethod = LogMethod.LogToTextfile
                        mLogFileName = "" 'you should set the default log file-name with the filename=...
                End Select
            End Set
        End Property
        Public Property LoggingFilename() As String
            Get
                Return mLogFileName
            End Get
            Set(ByVal Value As String)
                mLogFileName = Value
                ' Clearing the file name also resets the current level to 0.
                If LoggingFilename = "" Then
                    mLogLevel = 0
                End If
            End Set
        End Property
        '   Indent should be read only as it is set with the IndentLog/UnindentLog Subs
        Public ReadOnly Property LoggingIndent() As Short
            Get
                Return mLogIndent
            End Get
        End Property
        Public Property LoggingIndentString() As String
            Get
                Return mLogIndentChar
            End Get
            Set(ByVal Value As String)
                mLogIndentChar = Value
            End Set
        End Property
        ' class logging level from 0 to 2500 (Fatal --- Trace)
        Public Property LoggingLevelMax() As Integer
            Get
                Return mLogLevelMax
            End Get
            Set(ByVal Value As Integer)
                If Value >= 0 Then
                    mLogLevelMax = Value
                Else
                    mLogLevelMax = 0
                End If
            End Set
        End Property
        ' current logging level (sub-groups of class logging level from 2501 to 5000 (Debug, Info, Warn, Error))
        Public Property LoggingLevel() As Integer
            Get
                Return mLogLevel
            End Get
            Set(ByVal Value As Integer)
                If Value >= 0 Then
                    mLogLevel = Value
                Else
                    mLogLevel = 0
                End If
            End Set
        End Property
        Public Property LoggingModule() As String
            Get
                Return mLogModule
            End Get
            Set(ByVal Value As String)
                mLogModule = Value
            End Set
        End Property
        Public Property ShowIndents() As Boolean
            Get
                Return mLogShowIndents
            End Get
            Set(ByVal Value As Boolean)
                mLogShowIndents = Value
            End Set
        End Property

        Public Sub IndentLog()
            IndentLog(mLogModule, mLogLevel)
        End Sub
        Public Sub IndentLog(ByVal sNewModule As String, ByVal NewLevel As Integer)

            ' Past 20 levels nothing is pushed, yet the module and level below are still replaced.
            ' Unindent then restores the frame saved at depth 20.
            If mLogIndent < 20 Then  ' Limit logging indention depth
                mLogIndent += 1S
                ' save the actual values on the stack
                mLogModuleStack.Push(mLogModule)
                mLogLevelStack.Push(mLogLevel)
                mLogEnterLevelStack.Push(mLogEnterLevel)
            End If
            ' always use the cleaned vars as new values

            mLogModule = sNewModule
            mLogLevel = NewLevel
            mLogEnterLevel = NewLevel

            ' The Enter line is written at the newly set level.
            If mLogShowIndents Then WriteLog("Enter " & mLogModule)
        End Sub

        Public Sub UnindentLog()

            ' At depth 0 this does nothing, so surplus calls are ignored.
            If mLogIndent > 0 Then
                If mLogShowIndents = True Then
                    ' reset the Leave with the original LevelEnter
                    mLogLevel = mLogEnterLevel
                    WriteLog("Leave " & mLogModule)
                End If

                mLogIndent -= 1S
                ' get values from stack
                mLogModule = CStr(mLogModuleStack.Peek)
                mLogModuleStack.Pop()
                ' get levels
                mLogLevel = CInt(mLogLevelStack.Peek)
                mLogLevelStack.Pop()
                ' get level History
                mLogEnterLevel = CInt(mLogEnterLevelStack.Peek)
                mLogEnterLevelStack.Pop()
            Else
                ' ignore
            End If

        End Sub

        Public Sub StartLog(ByVal sStartString As String)
            ' Starting a log discards any open IndentLog frames and resets depth and levels to 0.
            If mLogLevelMax > 0 Then      ' disable logging if set to 0
                ' initialization
                'initiate the level as default
                mLogLevel = 0
                mLogEnterLevel = 0
                mLogIndent = 0

                mLogModuleStack.Clear()
                mLogLevelStack.Clear()
                mLogEnterLevelStack.Clear()

                If mLogMethod = LogMethod.LogToTextfile Then
                    Dim iFile As Integer
                    Try
                        iFile = FreeFile()
                        ' Output mode truncates the file, so each StartLog begins a new log.
                        ' Errors such as an empty file name are swallowed.
                        FileOpen(iFile, mLogFileName, OpenMode.Output) '"Output" is overwriting
                        PrintLine(iFile, TimeOfDay & ": " & "***Start Logging Level " & CStr(mLogLevelMax) & " ***")
                        PrintLine(iFile, Today)
                        PrintLine(iFile, "-------------------------------------------------------")
                        PrintLine(iFile, "--- " & sStartString)
                        PrintLine(iFile, "-------------------------------------------------------")
                        PrintLine(iFile, "")
                        FileClose(iFile)
                    Catch excep As Exception
                        ' ignore -> no log
                    End Try
                Else
                    ' no log 
                End If
            Else    'mLogLevelMax = 0 => Logging is OFF
                ' Even with logging off, a short header still replaces the file content.
                If mLogMethod = LogMethod.LogToTextfile Then
                    Dim iFile As Integer
                    Try
                        iFile = FreeFile()
                        FileOpen(iFile, mLogFileName, OpenMode.Output)
                        PrintLine(iFile, TimeOfDay & ": " & "***Logging OFF ***")
                        PrintLine(iFile, Today)
                        PrintLine(iFile, "-------------------------------------------------------")
                        PrintLine(iFile, "--- " & sStartString)
                        PrintLine(iFile, "-------------------------------------------------------")
                        FileClose(iFile)
                    Catch excep As Exception
                        ' nothing  -> logging is Off 
                    End Try
                End If
            End If
        End Sub

        Public Sub WriteLog(ByVal sModule As String, ByVal nLevel As Integer, ByVal nIndent As Short, ByVal sText As String)
            ' only logg if nlevel is positiv
            mLogModule = sModule

            ' Example: with max 5000, level 2500 is written, while 6000 and -1 are skipped.
            If nLevel >= 0 And nLevel <= mLogLevelMax Then

                If mLogMethod = LogMethod.LogToTextfile Then
                    Dim iFile As Integer
                    iFile = FreeFile()
                    Try
                        FileOpen(iFile, mLogFileName, OpenMode.Append)
                    Catch excep As Exception
                        ' The message box appears on every write that cannot open the file. The
                        ' PrintLine that follows then fails inside its own Try and is swallowed.
                        MsgBox("Could not open logging file: " & mLogFileName)
                    End Try
                    Try
                        ' StrDup with a String repeats only its first character. The default "  "
                        ' therefore gives one space per level, and "ab" at depth 3 gives "aaa". A
                        ' line looks like "10:15:02:  (Calc[2500]) text".
                        PrintLine(iFile, TimeOfDay & ":" & StrDup(nIndent, mLogIndentChar) & "(" & sModule & "[" & CStr(nLevel) & "]" & ") " & sText)
                        FileClose(iFile)
                    Catch excep As Exception
                    End Try
                End If
            Else
                ' do not write
            End If
        End Sub
        Public Sub WriteLog(ByVal sModule As String, ByVal sText As String)
            WriteLog(sModule, mLogLevel, mLogIndent, sText)
        End Sub
        Public Sub WriteLog(ByVal sModule As String, ByVal nLevel As Integer, ByVal sText As String)
            WriteLog(sModule, nLevel, mLogIndent, sText)
        End Sub
        Public Sub WriteLog(ByVal sText As String)
            WriteLog(mLogModule, mLogLevel, mLogIndent, sText)
        End Sub
        Public Sub WriteLog(ByVal nLevel As Integer, ByVal sText As String)
            WriteLog(mLogModule, nLevel, mLogIndent, sText)
        End Sub

        ''' <summary>
        ''' Returns True only when an existing file was deleted. An empty name, a missing file, any
        ''' error, or LogDebugOnly all return False.
        ''' </summary>
        Public Function KillLog() As Boolean
            Dim Result As Boolean = False
            Select Case mLogMethod
                Case LogMethod.LogToTextfile
                    Try     'Kill the outdated file
                        If mLogFileName <> "" Then
                            Dim LogFileInfo As System.IO.FileInfo = My.Computer.FileSystem.GetFileInfo(mLogFileName)
                            If LogFileInfo.Exists Then
                                Kill(mLogFileName)
                                Result = True
                            End If
                        End If
                    Catch ex As Exception
                        ' ignore -> file does not exist
                    End Try
            End Select
            Return Result
        End Function


    End Class
End Namespace
