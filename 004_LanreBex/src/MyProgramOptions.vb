''' <summary>
''' Optionen der Passmaßtabelle: die globalen Tabelleneinstellungen aus &lt;GlobalPath&gt;\ClsTab.xml
''' und die eigenen des Benutzers (gespeichert mit SaveMyUserChanges). Der gemeinsame Teil
''' (globale Datei, private Optionen) kommt aus VALRETIA.Framework.Config.ProgramOptions.
''' </summary>
Friend Class MyProgramOptions
    Inherits VALRETIA.Framework.Config.ProgramOptions

    Public Sub New(ByVal GlobalPath As String)
        MyBase.New(GlobalPath, MY_SHORT_NAME, GetType(TolTableProperties))   ' liest <GlobalPath>\ClsTab.xml
        AddPrivateOption(New TolTableProperties)                              ' Benutzerwerte (Vorgabewerte)
        InitializePrivate()                                                   ' gespeicherte Werte lesen
    End Sub

    Public ReadOnly Property GlobalTableAttributes As TolTableProperties
        Get
            Return CType(GlobalOptions, TolTableProperties)
        End Get
    End Property

    Public Property UserTableAttributes As TolTableProperties
        Get
            Return CType(GetPrivateOptionByType(GetType(TolTableProperties)), TolTableProperties)
        End Get
        Set(value As TolTableProperties)
            AddPrivateOption(value)
        End Set
    End Property

End Class
