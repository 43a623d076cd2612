Imports System.Xml.Serialization
Imports Microsoft.Win32

Namespace Config

    '*******************************************************************************
    'Class: ProgramOptions
    '
    'Description: Programmoptionen eines Tools.
    '   Private Optionen (Benutzer): Objekte, die mit AddPrivateOption angemeldet
    '   werden; jedes wird mit dem XmlSerializer gelesen/geschrieben, je Typ
    '   - ConfigFile: Datei <PrivatePath>\<Typ.FullName>.xml
    '   - Registry:   HKEY_CURRENT_USER\<PrivatePath>, Wert <Typ.FullName> (XML-Text)
    '   Globale Optionen (alle Benutzer): Datei <GlobalPath>\<ShortName>.xml,
    '   gelesen mit dem XmlSerializer in ein Objekt des im Konstruktor genannten Typs.
    '   Die Typen müssen Public sein und einen Public Sub New() ohne Parameter haben.
    '
    '   Beispiel (Plug-in):
    '       Public Class MyProgramOptions
    '           Inherits VALRETIA.Framework.Config.ProgramOptions
    '           Public Sub New(ByVal GlobalPath As String)
    '               MyBase.New(GlobalPath, "MacRun", GetType(MacRunConfig))   ' liest <GlobalPath>\MacRun.xml
    '               AddPrivateOption(New MacRunUserConfig)                     ' Benutzeroptionen (Vorgabewerte)
    '               InitializePrivate()                                        ' gespeicherte Werte lesen
    '           End Sub
    '           Public ReadOnly Property GlobalConfig() As MacRunConfig
    '               Get
    '                   Return CType(GlobalOptions, MacRunConfig)
    '               End Get
    '           End Property
    '       End Class
    '   SaveMyUserChanges() schreibt die privaten Optionen zurück.
    '*******************************************************************************
    Public Class ProgramOptions

        ''' <summary>Where the private (per user) options are stored.</summary>
        Public Enum OptTypePrivate
            ''' <summary>One XML file per option type in the folder PrivatePath.</summary>
            ConfigFile = 0
            ''' <summary>One string value per option type under HKEY_CURRENT_USER\PrivatePath.</summary>
            Registry = 1
        End Enum

        ''' <summary>Default PrivatePath for ConfigFile: &lt;ApplicationData&gt;\VALRETIA\VALRETIA_Tools.</summary>
        Public Shared ReadOnly DefaultPrivatePath As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VALRETIA", "VALRETIA_Tools")

        Private mPrivateOptType As OptTypePrivate = OptTypePrivate.ConfigFile
        Private mPrivatePath As String = DefaultPrivatePath
        Private mPrivateOptions As New List(Of Object)
        Private mGlobalPath As String = ""
        Private mShortName As String = ""
        Private mGlobalOptions As Object = Nothing
        Private mGlobalOptType As Type = Nothing
        Private mLastError As String = ""

        ''' <summary>Options without global preferences (private options only).</summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Options with the global preference file &lt;GlobalPath&gt;\&lt;ShortName&gt;.xml. When GlobalOptType is given and the
        ''' file exists, it is read (XmlSerializer) into GlobalOptions; HasGlobalPrefs tells whether that worked.
        ''' Private options keep their defaults (ConfigFile under DefaultPrivatePath) until AddPrivateOption/InitializePrivate.
        ''' </summary>
        Public Sub New(ByVal GlobalPath As String, ByVal ShortName As String, Optional ByVal GlobalOptType As Type = Nothing)
            mGlobalPath = If(GlobalPath, "")
            mShortName = If(ShortName, "")
            mGlobalOptType = GlobalOptType
            If GlobalOptType IsNot Nothing Then mGlobalOptions = ReadGlobalOptions(GlobalOptType)
        End Sub

#Region "Globale Optionen"
        ''' <summary>Folder of the global preference file, as given to the constructor.</summary>
        Public ReadOnly Property GlobalPath() As String
            Get
                Return mGlobalPath
            End Get
        End Property

        ''' <summary>Short name of the tool; the global preference file is &lt;GlobalPath&gt;\&lt;ShortName&gt;.xml.</summary>
        Public ReadOnly Property ShortName() As String
            Get
                Return mShortName
            End Get
        End Property

        ''' <summary>Full name of the global preference file &lt;GlobalPath&gt;\&lt;ShortName&gt;.xml.</summary>
        Public ReadOnly Property GlobalFile() As String
            Get
                Return System.IO.Path.Combine(mGlobalPath, mShortName & ".xml")
            End Get
        End Property

        ''' <summary>
        ''' True when the global preference file exists (and, when a GlobalOptType was given, it was read into GlobalOptions).
        ''' </summary>
        Public Overridable ReadOnly Property HasGlobalPrefs() As Boolean
            Get
                If mGlobalPath = "" OrElse mShortName = "" Then Return False
                If mGlobalOptType IsNot Nothing Then Return mGlobalOptions IsNot Nothing
                Return System.IO.File.Exists(GlobalFile)
            End Get
        End Property

        ''' <summary>The object read from the global preference file (type GlobalOptType of the constructor); Nothing when none was read.</summary>
        Public ReadOnly Property GlobalOptions() As Object
            Get
                Return mGlobalOptions
            End Get
        End Property

        ''' <summary>
        ''' Reads the global preference file into a new object of OptType (XmlSerializer); Nothing when the file
        ''' is missing or can't be read (LastError says why).
        ''' </summary>
        Public Function ReadGlobalOptions(ByVal OptType As Type) As Object
            mLastError = ""
            If mGlobalPath = "" OrElse mShortName = "" OrElse Not System.IO.File.Exists(GlobalFile) Then
                mLastError = "Global preference file not found: " & GlobalFile
                Return Nothing
            End If
            Try
                Using Reader As New System.IO.StreamReader(GlobalFile, System.Text.Encoding.UTF8)
                    Return New XmlSerializer(OptType).Deserialize(Reader)
                End Using
            Catch ex As Exception
                mLastError = "Global preference file not readable: " & GlobalFile & " (" & MessageOf(ex) & ")"
                Return Nothing
            End Try
        End Function
#End Region

#Region "Private Optionen"
        ''' <summary>Storage of the private options: ConfigFile (default) or Registry.</summary>
        Public Property PrivateOptType() As OptTypePrivate
            Get
                Return mPrivateOptType
            End Get
            Set(ByVal value As OptTypePrivate)
                mPrivateOptType = value
            End Set
        End Property

        ''' <summary>ConfigFile: folder of the option files (default DefaultPrivatePath). Registry: sub key of HKEY_CURRENT_USER.</summary>
        Public Property PrivatePath() As String
            Get
                Return mPrivatePath
            End Get
            Set(ByVal value As String)
                mPrivatePath = If(value, "")
            End Set
        End Property

        ''' <summary>Why the last read or save failed; "" when it worked.</summary>
        Public ReadOnly Property LastError() As String
            Get
                Return mLastError
            End Get
        End Property

        ''' <summary>
        ''' Registers an option object (with its default values) as a private option. One object per type;
        ''' an object of a type already registered replaces the old one. Call InitializePrivate afterwards to read the stored values.
        ''' </summary>
        Public Sub AddPrivateOption(ByVal Opt As Object)
            If Opt Is Nothing Then Return
            Dim Idx As Integer = IndexOfType(Opt.GetType)
            If Idx >= 0 Then
                mPrivateOptions(Idx) = Opt
            Else
                mPrivateOptions.Add(Opt)
            End If
        End Sub

        ''' <summary>
        ''' Reads each registered private option from its file/registry value under PrivatePath and puts the read object
        ''' in its place. Where nothing is stored (or it can't be read), the registered object keeps its defaults.
        ''' </summary>
        Public Sub InitializePrivate()
            mLastError = ""
            For i As Integer = 0 To mPrivateOptions.Count - 1
                Dim OptType As Type = mPrivateOptions(i).GetType
                Try
                    Dim Xml As String = ReadPrivateXml(OptType)
                    If Xml IsNot Nothing Then
                        Using Reader As New System.IO.StringReader(Xml)
                            mPrivateOptions(i) = New XmlSerializer(OptType).Deserialize(Reader)
                        End Using
                    End If
                Catch ex As Exception
                    mLastError = "Private option " & OptType.FullName & " not readable (" & MessageOf(ex) & ")"
                End Try
            Next
        End Sub

        ''' <summary>The registered private option object of type OptType; Nothing when none is registered.</summary>
        Public Function GetPrivateOptionByType(ByVal OptType As Type) As Object
            Dim Idx As Integer = IndexOfType(OptType)
            If Idx < 0 Then Return Nothing
            Return mPrivateOptions(Idx)
        End Function

        ''' <summary>Writes every registered private option to its file/registry value under PrivatePath. False on failure (see LastError).</summary>
        Public Function SavePrivate() As Boolean
            mLastError = ""
            For Each Opt As Object In mPrivateOptions
                Try
                    Dim Xml As New Utf8StringWriter
                    Call New XmlSerializer(Opt.GetType).Serialize(Xml, Opt)
                    WritePrivateXml(Opt.GetType, Xml.ToString)
                Catch ex As Exception
                    mLastError = "Private option " & Opt.GetType.FullName & " not saved (" & MessageOf(ex) & ")"
                End Try
            Next
            Return mLastError = ""
        End Function

        ''' <summary>Saves the user's changes, i.e. the private options (SavePrivate). Derived classes may add more.</summary>
        Public Overridable Sub SaveMyUserChanges()
            SavePrivate()
        End Sub
#End Region

        Private Function IndexOfType(ByVal OptType As Type) As Integer
            For i As Integer = 0 To mPrivateOptions.Count - 1
                If mPrivateOptions(i).GetType Is OptType Then Return i
            Next
            Return -1
        End Function

        Private Function PrivateFile(ByVal OptType As Type) As String
            Return System.IO.Path.Combine(mPrivatePath, OptType.FullName & ".xml")
        End Function

        ' XML-Text der Option oder Nothing, wenn keiner gespeichert ist
        Private Function ReadPrivateXml(ByVal OptType As Type) As String
            If mPrivateOptType = OptTypePrivate.Registry Then
                Using Key As RegistryKey = Registry.CurrentUser.OpenSubKey(mPrivatePath)
                    If Key Is Nothing Then Return Nothing
                    Return TryCast(Key.GetValue(OptType.FullName), String)
                End Using
            End If
            If Not System.IO.File.Exists(PrivateFile(OptType)) Then Return Nothing
            Return System.IO.File.ReadAllText(PrivateFile(OptType), System.Text.Encoding.UTF8)
        End Function

        Private Sub WritePrivateXml(ByVal OptType As Type, ByVal Xml As String)
            If mPrivateOptType = OptTypePrivate.Registry Then
                Using Key As RegistryKey = Registry.CurrentUser.CreateSubKey(mPrivatePath)
                    Key.SetValue(OptType.FullName, Xml)
                End Using
                Return
            End If
            System.IO.Directory.CreateDirectory(mPrivatePath)
            System.IO.File.WriteAllText(PrivateFile(OptType), Xml, System.Text.Encoding.UTF8)
        End Sub

        ' Die Datei wird als UTF-8 geschrieben, also muss der XML-Text auch UTF-8 angeben
        Private Class Utf8StringWriter
            Inherits System.IO.StringWriter
            Public Overrides ReadOnly Property Encoding As System.Text.Encoding
                Get
                    Return System.Text.Encoding.UTF8
                End Get
            End Property
        End Class

        Private Shared Function MessageOf(ByVal ex As Exception) As String
            If ex.InnerException IsNot Nothing Then Return ex.Message & " " & ex.InnerException.Message
            Return ex.Message
        End Function

    End Class

End Namespace
