Namespace LicenseCommandVB.VALRETIA.Common
''' <summary>
''' Action performed with the value of a command line argument (Name = short name, Value = value or "")
''' </summary>
Public Delegate Sub ArgumentAction(Name As String, Value As String)

''' <summary>
''' Command line parser: switches "-x", "--name" or "/x" (short or long name, long names without
''' regard to case); an argument with a value takes it from the next word or after ":" / "=",
''' e.g. "-f lic.lic", "-f:lic.lic", "--filename=lic.lic".
''' </summary>
Public Class CommandParser

    ''' <summary>
    ''' The values are bit flags and can be combined. For example, Required Or Help gives 3, which
    ''' the fourth Argument overload accepts as a UInteger.
    ''' </summary>
    <Flags()> _
    Public Enum CommandAttributes As UInteger
        None = 0
        Required = 1
        Help = 2
    End Enum

    Private Class ArgumentDef
        Public ShortName As String
        Public LongName As String
        Public Description As String
        Public ValueName As String
        ''' <summary>
        ''' Parse and GetHelp only check whether this is greater than zero, and Parse takes at most
        ''' one value per occurrence.
        ''' </summary>
        Public ValueCount As Integer
        Public Attributes As CommandAttributes
        Public Action As ArgumentAction
        ''' <summary>
        ''' Set by Parse once the switch has been seen. Parse uses it to report required switches
        ''' that never appeared.
        ''' </summary>
        Public Found As Boolean
    End Class

    Private m_Title As String
    Private m_Arguments As New List(Of ArgumentDef)

    ''' <summary>
    ''' Parse fills this list and the next one, so callers read them after it returns.
    ''' </summary>
    Public ReadOnly Property UnknownCommands As New List(Of String)
    Public ReadOnly Property MissingRequiredCommands As New List(Of String)

    Public Sub New(Title As String)
        m_Title = Title
    End Sub

    Public Sub Argument(ShortName As String, LongName As String, Description As String, Action As ArgumentAction)
        Argument(ShortName, LongName, Description, "", 0, CommandAttributes.None, Action)
    End Sub

    Public Sub Argument(ShortName As String, LongName As String, Description As String, Attributes As UInteger, Action As ArgumentAction)
        Argument(ShortName, LongName, Description, "", 0, Attributes, Action)
    End Sub

    Public Sub Argument(ShortName As String, LongName As String, Description As String, ValueName As String, ValueCount As Integer, Action As ArgumentAction)
        Argument(ShortName, LongName, Description, ValueName, ValueCount, CommandAttributes.None, Action)
    End Sub

    Public Sub Argument(ShortName As String, LongName As String, Description As String, ValueName As String, ValueCount As Integer, Attributes As UInteger, Action As ArgumentAction)
        m_Arguments.Add(New ArgumentDef With {.ShortName = ShortName, .LongName = LongName, .Description = Description, _
                        .ValueName = ValueName, .ValueCount = ValueCount, .Attributes = CType(Attributes, CommandAttributes), .Action = Action})
    End Sub

    ''' <summary>
    ''' Parses the command line of the process.
    ''' </summary>
    Public Sub Parse()
        ' Element 0 of GetCommandLineArgs is the program itself, so it is skipped.
        Parse(Environment.GetCommandLineArgs().Skip(1).ToArray())
    End Sub

    Public Sub Parse(Args() As String)
        Dim i As Integer = 0
        Dim HelpGiven As Boolean = False

        Do While i < Args.Length
            Dim Word As String = Args(i)
            ' Every leading "-" and "/" is removed, in any mix. For example, "--x", "/x" and "-/x"
            ' all give "x".
            Dim Name As String = Word.TrimStart("-"c, "/"c)
            Dim Value As String = Nothing
            Dim Arg As ArgumentDef = Nothing

            ' A word without a prefix, or one made only of prefixes such as "--", finds no
            ' definition and ends up in UnknownCommands.
            If Name <> Word AndAlso Name <> "" Then
                Dim Sep As Integer = Name.IndexOfAny(New Char() {":"c, "="c})
                ' A separator at position 0 does not split the name. For example,
                ' "--FileName=lic.lic" gives Sep 8, Value "lic.lic" and Name "FileName".
                If Sep > 0 Then
                    Value = Name.Substring(Sep + 1)
                    Name = Name.Substring(0, Sep)
                End If
                ' Short names must match exactly, while long names ignore case. The first
                ' definition that was registered wins.
                Arg = m_Arguments.Find(Function(a) a.ShortName = Name OrElse String.Equals(a.LongName, Name, StringComparison.OrdinalIgnoreCase))
            End If

            If Arg Is Nothing Then
                UnknownCommands.Add(Word)
            Else
                Arg.Found = True
                ' A help switch turns off the required-switch check after the loop.
                If Arg.Attributes And CommandAttributes.Help Then HelpGiven = True
                If Arg.ValueCount > 0 AndAlso Value Is Nothing Then
                    ' The value is the next word, unless that is a switch.
                    If i + 1 < Args.Length AndAlso Not Args(i + 1).StartsWith("-") Then
                        i += 1
                        Value = Args(i)
                    End If
                End If
                ' An empty value, as in "-f:", counts as missing, and the action is not called.
                If Arg.ValueCount > 0 AndAlso String.IsNullOrEmpty(Value) Then
                    MissingRequiredCommands.Add(Word & " <" & Arg.ValueName & ">")
                Else
                    ' The action always receives the short name, even when the long name was
                    ' typed. A switch without a value gets "", but it does get any value written
                    ' after ":" or "=".
                    Arg.Action(Arg.ShortName, If(Value, ""))
                End If
            End If
            i += 1
        Loop

        If Not HelpGiven Then
            For Each Arg As ArgumentDef In m_Arguments
                ' Missing switches are reported by their short name with a single dash.
                If (Arg.Attributes And CommandAttributes.Required) AndAlso Not Arg.Found Then MissingRequiredCommands.Add("-" & Arg.ShortName)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Help text: title, usage line and one line per argument.
    ''' </summary>
    Public Function GetHelp() As String
        Dim sb As New System.Text.StringBuilder()
        ' Element 0 of the command line is the program path, so only its file name is shown.
        Dim ExeName As String = IO.Path.GetFileName(Environment.GetCommandLineArgs()(0))

        sb.AppendLine(m_Title)
        sb.AppendLine("Usage: " & ExeName & " [-switch [value]] ...")
        For Each Arg As ArgumentDef In m_Arguments
            Dim Names As String = "  -" & Arg.ShortName & ", --" & Arg.LongName
            If Arg.ValueCount > 0 Then Names = Names & " <" & Arg.ValueName & ">"
            ' Names are padded to 46 characters so descriptions line up. Longer names are not cut,
            ' so they push their description further right.
            sb.AppendLine(Names.PadRight(46) & Arg.Description)
        Next
        Return sb.ToString()
    End Function

End Class
End Namespace
