Imports System.Text.RegularExpressions

Namespace Text

    '*******************************************************************************
    'Class: NLS
    '
    'Description: Sprachabhängige Texte aus einer Sprachdatei
    '             <LangFilePath>\<AppName>.<Language>.lng (UTF-8).
    '             [Section] beginnt einen Abschnitt, darin Zeilen Name=Text;
    '             der Schlüssel ist "Section.Name". Leerzeilen und Zeilen mit ";"
    '             am Anfang zählen nicht. "\n" im Text ist ein Zeilenumbruch,
    '             %1, %2, ... werden durch die Ersetzungen 1, 2, ... ersetzt.
    '
    'Rückgabecodes (RC): 0 gefunden, 1 Schlüssel fehlt, 2 Ersetzungsfehler,
    '                    3 Wertfehler (GetNLInt auf keine ganze Zahl)
    '*******************************************************************************
    Public Class NLS

        Public Const RC_OK As Integer = 0
        Public Const RC_KEY_NOT_FOUND As Integer = 1
        Public Const RC_SUBSTITUTE_ERROR As Integer = 2
        Public Const RC_VALUE_ERROR As Integer = 3

        Private mAppName As String = ""
        Private mLangFilePath As String = ""
        Private mLanguage As String = ""
        Private mLangFileName As String = ""
        Private mLastError As String = ""
        ' Abschnitt -> (Name -> Text)
        Private mTexts As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

        Private Shared ReadOnly PlaceHolder As New Regex("%(\d+)")

        ''' <summary>Name of the application; the language file is &lt;AppName&gt;.&lt;Language&gt;.lng.</summary>
        Public Property AppName() As String
            Get
                Return mAppName
            End Get
            Set(ByVal value As String)
                mAppName = If(value, "")
            End Set
        End Property

        ''' <summary>Folder that holds the language files (set it before Language).</summary>
        Public Property LangFilePath() As String
            Get
                Return mLangFilePath
            End Get
            Set(ByVal value As String)
                mLangFilePath = If(value, "")
            End Set
        End Property

        ''' <summary>
        ''' The loaded language, e.g. "de-DE". Setting it loads &lt;LangFilePath&gt;\&lt;AppName&gt;.&lt;Language&gt;.lng;
        ''' when that fails, LastError says why, no texts are loaded and Language reads "".
        ''' </summary>
        Public Property Language() As String
            Get
                Return mLanguage
            End Get
            Set(ByVal value As String)
                LoadLanguage(If(value, ""))
            End Set
        End Property

        ''' <summary>File name (without folder) of the language file last loaded or tried.</summary>
        Public ReadOnly Property LangFileName() As String
            Get
                Return mLangFileName
            End Get
        End Property

        ''' <summary>Why the last setting of Language failed; "" after a successful load.</summary>
        Public ReadOnly Property LastError() As String
            Get
                Return mLastError
            End Get
        End Property

        ''' <summary>The text of Key ("Section.Name"); "" when it is missing.</summary>
        Public Function GetNLString(ByVal Key As String) As String
            Dim RC As Integer
            Return GetNLString(Key, RC)
        End Function

        ''' <summary>
        ''' The text of Key ("Section.Name") with %1, %2, ... replaced by Substitutes (several strings or one String array).
        ''' RC: 0 found; 1 key not found (returns ""); 2 the highest placeholder number differs from the number
        ''' of substitutes (the text is returned with what could be replaced).
        ''' </summary>
        Public Function GetNLString(ByVal Key As String, ByRef RC As Integer, ByVal ParamArray Substitutes() As String) As String
            Dim Text As String = Nothing
            If Not FindText(Key, Text) Then
                RC = RC_KEY_NOT_FOUND
                Return ""
            End If
            If Substitutes Is Nothing Then Substitutes = New String() {}

            Dim MaxNumber As Integer = 0
            Text = PlaceHolder.Replace(Text, Function(M As Match)
                                                 Dim Number As Integer
                                                 If Not Integer.TryParse(M.Groups(1).Value, Number) Then Return M.Value
                                                 If Number > MaxNumber Then MaxNumber = Number
                                                 If Number >= 1 AndAlso Number <= Substitutes.Length Then Return Substitutes(Number - 1)
                                                 Return M.Value
                                             End Function)
            If MaxNumber <> Substitutes.Length Then
                RC = RC_SUBSTITUTE_ERROR
            Else
                RC = RC_OK
            End If
            Return Text
        End Function

        ''' <summary>
        ''' The text of Key as a whole number. RC: 0 found; 1 key not found; 3 the text is no whole number (returns 0).
        ''' </summary>
        Public Function GetNLInt(ByVal Key As String, ByRef RC As Integer) As Integer
            Dim Text As String = Nothing
            Dim Value As Integer
            If Not FindText(Key, Text) Then
                RC = RC_KEY_NOT_FOUND
                Return 0
            End If
            If Not Integer.TryParse(Text.Trim, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, Value) Then
                RC = RC_VALUE_ERROR
                Return 0
            End If
            RC = RC_OK
            Return Value
        End Function

        ' Schlüssel am LETZTEN Punkt in Abschnitt und Name teilen
        Private Function FindText(ByVal Key As String, ByRef Text As String) As Boolean
            If Key Is Nothing Then Return False
            Dim Pos As Integer = Key.LastIndexOf("."c)
            Dim Section As Dictionary(Of String, String) = Nothing
            If Pos < 0 Then Return False
            If Not mTexts.TryGetValue(Key.Substring(0, Pos), Section) Then Return False
            Return Section.TryGetValue(Key.Substring(Pos + 1), Text)
        End Function

        Private Sub LoadLanguage(ByVal NewLanguage As String)
            Dim FullName As String
            Dim Lines() As String

            mTexts.Clear()
            mLanguage = ""
            mLastError = ""
            mLangFileName = mAppName & "." & NewLanguage & ".lng"

            If NewLanguage = "" Then
                mLastError = "No language given"
                Return
            End If
            If mLangFilePath = "" Then
                FullName = mLangFileName
            Else
                FullName = System.IO.Path.Combine(mLangFilePath, mLangFileName)
            End If
            If Not System.IO.File.Exists(FullName) Then
                mLastError = "Language file not found: " & FullName
                Return
            End If
            Try
                Lines = System.IO.File.ReadAllLines(FullName, System.Text.Encoding.UTF8)
            Catch ex As Exception
                mLastError = "Language file not readable: " & FullName & " (" & ex.Message & ")"
                Return
            End Try

            Dim Section As Dictionary(Of String, String) = Nothing
            Dim SectionName As String = ""
            For Each RawLine As String In Lines
                Dim Line As String = RawLine.Trim
                If Line = "" OrElse Line.StartsWith(";") Then Continue For
                If Line.StartsWith("[") AndAlso Line.EndsWith("]") Then
                    SectionName = Line.Substring(1, Line.Length - 2).Trim
                    If Not mTexts.TryGetValue(SectionName, Section) Then
                        Section = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        mTexts.Add(SectionName, Section)
                    End If
                    Continue For
                End If
                Dim Pos As Integer = Line.IndexOf("="c)
                If Pos <= 0 OrElse Section Is Nothing Then Continue For
                ' Text = alles nach dem ersten "=" (führende Leerzeichen der Zeile zählen nicht)
                Dim Value As String = RawLine.TrimStart.Substring(Pos).TrimEnd(ControlChars.Cr)
                Value = Value.Substring(1).Replace("\n", vbCrLf)
                Section(Line.Substring(0, Pos).Trim) = Value
            Next
            mLanguage = NewLanguage
        End Sub

    End Class

End Namespace
