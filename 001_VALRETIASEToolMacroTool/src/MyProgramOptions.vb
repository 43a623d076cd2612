Imports System.Xml.Serialization

''' <summary>
''' Optionen von MacRun. Global (alle Benutzer): &lt;GlobalPath&gt;\MacRun.xml, gelesen in GlobalConfig.
''' Privat (Benutzer): UserConfig, gleicher Aufbau, gespeichert von SaveMyUserChanges.
''' </summary>
Public Class MyProgramOptions
    Inherits VALRETIA.Framework.Config.ProgramOptions

    Public Const MY_SHORT_NAME As String = "MacRun"

    Private m_GlobalConfig As MacRunConfig

    Public Sub New(ByVal GlobalPath As String)
        MyBase.New(GlobalPath, MY_SHORT_NAME, GetType(MacRunConfig))
        ' Ohne lesbare Datei bleibt die Befehlsliste leer.
        m_GlobalConfig = CType(GlobalOptions, MacRunConfig)
        If m_GlobalConfig Is Nothing Then m_GlobalConfig = New MacRunConfig
        AddPrivateOption(New MacRunConfig)
        InitializePrivate()
    End Sub

    Public ReadOnly Property GlobalConfig As MacRunConfig
        Get
            Return m_GlobalConfig
        End Get
    End Property

    Public ReadOnly Property UserConfig As MacRunConfig
        Get
            Return CType(GetPrivateOptionByType(GetType(MacRunConfig)), MacRunConfig)
        End Get
    End Property

End Class

''' <summary>
''' Inhalt von MacRun.xml: Befehls-IDs (Abschnitte der Sprachdatei), je Befehl an gleicher Stelle
''' ein Makroeintrag "Makrodatei;zweites Feld" und die Umgebungen "{CATID};ID,ID,...".
''' </summary>
<XmlRoot("MacRun")>
Public Class MacRunConfig

    <XmlArray("ListCommandID"), XmlArrayItem("ID")>
    Public ListCommandID As New List(Of String)

    <XmlArray("ListCommandMacros"), XmlArrayItem("Macro")>
    Public ListCommandMacros As New List(Of String)

    <XmlArray("ListCommandEnv"), XmlArrayItem("Env")>
    Public ListCommandEnv As New List(Of String)

    ''' <summary>
    ''' Liest einen Umgebungseintrag "{CATID};ID,ID,...": Catid bekommt die CATID, zurück kommen die
    ''' Indizes der Befehle in ListCommandID. Nothing, wenn die CATID keine GUID ist oder eine ID fehlt.
    ''' </summary>
    Public Function GetEnvList(ByVal EnvEntry As String, ByRef Catid As Guid) As List(Of Integer)
        If EnvEntry Is Nothing Then Return Nothing
        Dim Teile() As String = EnvEntry.Split(New Char() {";"c}, 2)
        If Not Guid.TryParse(Teile(0).Trim, Catid) Then Return Nothing

        Dim Indizes As New List(Of Integer)
        If Teile.Length > 1 Then
            For Each ID As String In Teile(1).Split(","c)
                If ID.Trim = "" Then Continue For
                Dim Idx As Integer = ListCommandID.FindIndex(Function(S) String.Equals(S.Trim, ID.Trim, StringComparison.OrdinalIgnoreCase))
                If Idx < 0 Then Return Nothing
                Indizes.Add(Idx)
            Next
        End If
        Return Indizes
    End Function

End Class
