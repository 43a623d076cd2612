Imports VALRETIA.Framework.Geometry
Imports VALRETIA.Framework.Math
Imports VALRETIA.Framework.Text
Imports VALRETIA.Framework.Config
Imports GC = VALRETIA.Framework.Geometry.GeometryConstants

''' <summary>Benutzeroptionen für den ProgramOptions-Test (XmlSerializer braucht Public und New()).</summary>
Public Class TestUserOptions
    ''' <summary>
    ''' Both properties are public and read/write, and the class has an implicit parameterless New,
    ''' so the XmlSerializer in ProgramOptions can write and read them; 100 and "Vorgabe" are what
    ''' InitializePrivate leaves in place while nothing is stored yet.
    ''' </summary>
    Public Property Width As Integer = 100
    Public Property Caption As String = "Vorgabe"
End Class

''' <summary>Globale Optionen für den ProgramOptions-Test.</summary>
Public Class TestGlobalOptions
    ''' <summary>
    ''' The list is created up front, so deserializing the Commands element of Probe.xml fills it
    ''' with one String per &lt;string&gt; item.
    ''' </summary>
    Public Property Commands As New List(Of String)
End Class

Public Class FrameworkTests

    ''' <summary>
    ''' Each call returns a new, empty folder with a GUID name, so tests never see each other's
    ''' files; the folder is not removed afterwards.
    ''' </summary>
    Private Shared Function NewTempDir() As String
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "VALRETIA_FW_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Dir)
        Return Dir
    End Function

    <Fact>
    Public Sub Geometry_PositionsIntersectionsDistances()
        ' Punkte: Lage zu einer Richtung und zum Kreis, Abstand
        Dim Origin As New Point2D(0, 0)
        ' With (1,0) held fixed, only the first point changes: (0,1) is expected on the left,
        ' (0,-1) on the right and (5,0) on the line.
        Assert.Equal(GC.PointPositionLine.LineLeft, Origin.PointPositonToVectorPoint(New Point2D(0, 1), New Point2D(1, 0)))
        Assert.Equal(GC.PointPositionLine.LineRight, Origin.PointPositonToVectorPoint(New Point2D(0, -1), New Point2D(1, 0)))
        Assert.Equal(GC.PointPositionLine.LineOn, Origin.PointPositonToVectorPoint(New Point2D(5, 0), New Point2D(1, 0)))
        ' The 3-4-5 triangle gives 5, and (1,2,2) gives sqrt(1+4+4) = 3; both are compared to 9
        ' decimal places.
        Assert.Equal(5.0, Origin.DistanceBetweenPoints(New Point2D(3, 4)), 9)
        Assert.Equal(3.0, New Point3D(0, 0, 0).DistanceBetweenPoints(New Point3D(1, 2, 2)), 9)
        ' Parameter auf der Strecke von Q nach R, in beiden Richtungen von Q aus gemessen
        Assert.Equal(0.75, New Point2D(3, 0.75).ParameterOfPointOnLineFromPointToPoint(New Point2D(0, 0), New Point2D(4, 1)), 9)
        Assert.Equal(0.75, New Point2D(1, 0.25).ParameterOfPointOnLineFromPointToPoint(New Point2D(4, 1), New Point2D(0, 0)), 9)
        ' (5,1.25) lies on the line but beyond Q, outside the segment; there the expected result
        ' is exactly -1.0, compared with no tolerance.
        Assert.Equal(-1.0, New Point2D(5, 1.25).ParameterOfPointOnLineFromPointToPoint(New Point2D(4, 1), New Point2D(0, 0)))
        Assert.True(New Point3D(1, 0, 0).Cross(New Point3D(0, 1, 0)) = New Point3D(0, 0, 1))

        ' Linien: y = 1 und x = 2 schneiden sich in (2,1); Abstand von (3,4) zu y = 1 ist 3
        Dim Horizontal As New Line2D(New Point2D(0, 1), New Point2D(1, 1))
        Dim Vertical As New Line2D(New Point2D(2, 0), New Point2D(2, 5))
        Assert.True(Horizontal.PointIntersectWithLine(Vertical) = New Point2D(2, 1))
        Dim Cut As Point2D = Nothing
        Assert.True(Horizontal.PointOfIntersectionLineLine(Vertical, Cut))
        Assert.True(Cut = New Point2D(2, 1))
        Assert.Null(Horizontal.PointIntersectWithLine(New Line2D(New Point2D(0, 3), New Point2D(4, 3))))
        Assert.Equal(3.0, Horizontal.DistanceFromPoint(New Point2D(3, 4)), 9)
        ' Senkrechte durch einen Punkt der Linie: x = 3
        Dim Normal As Line2D = Horizontal.PerpendicularLineThroughPoint(New Point2D(3, 1))
        ' The perpendicular through (3,1) is x = 3, so (3,7) lies on it (distance 0) and (4,1) is
        ' 1 away.
        Assert.Equal(0.0, Normal.DistanceFromPoint(New Point2D(3, 7)), 9)
        Assert.Equal(1.0, Normal.DistanceFromPoint(New Point2D(4, 1)), 9)
        Dim Implicit As New Line2D()
        ' (0,2) with -2 gives 0x + 2y - 2 = 0, i.e. y = 1; the assertion expects = to treat it as
        ' equal to Horizontal, which was built from two points.
        Implicit.SetImplicit(New Point2D(0, 2), -2)    ' 2y - 2 = 0 ist dieselbe Linie
        Assert.True(Implicit = Horizontal)

        ' Kreise
        Dim Circle As New Circle2D(0, 0, 5)
        ' With radius 5 around the origin, (3,4) lies at distance 5 (on), (1,1) inside and (6,0)
        ' outside.
        Assert.Equal(GC.PointPositionCircle.CircleOn, Circle.PointIsInside(New Point2D(3, 4)))
        Assert.Equal(GC.PointPositionCircle.CircleInside, Circle.PointIsInside(New Point2D(1, 1)))
        Assert.Equal(GC.PointPositionCircle.CircleOutside, Origin.PointPositionToCircle(New Point2D(6, 0), 5))

        ' Flächen
        Dim Area As New Area2D(0, 0, 10, 5)
        Assert.True(Area.IsPointInside(5, 2))
        Assert.False(Area.IsPointInside(11, 2))
        ' The area is x 0..10, y 0..5 (order as read back on 548). (8,3,12,9) overlaps its corner,
        ' while (10,0,12,5) only shares the edge x = 10 and still counts as outside.
        Assert.True(Area.AreaIntersects(New Area2D(8, 3, 12, 9)))
        Assert.True(Area.IsAreaOutside(New Area2D(10, 0, 12, 5)))   ' nur berührend
        Dim Union As Area2D = Area + New Area2D(8, 3, 12, 9)
        ' The union is the bounding box of both areas: min x 0, min y 0, max x 12, max y 9.
        Assert.Equal({0.0, 0.0, 12.0, 9.0}, {Union.XMin, Union.YMin, Union.XMax, Union.YMax})
        ' eine leere Fläche trägt nichts bei, weder als Summand noch mit AddArea
        Dim Bounds As Area2D = New Area2D() + New Area2D(2, 3, 4, 5)
        Bounds.AddArea(New Area2D())
        Assert.Equal({2.0, 3.0, 4.0, 5.0}, {Bounds.XMin, Bounds.YMin, Bounds.XMax, Bounds.YMax})
        ' 10 wide times 5 high gives 50.
        Assert.Equal(50.0, Area.Area)

        ' Matrizen
        Dim A As New Matrix3D, B As New Matrix3D
        A.ToUnit() : B.ToUnit()
        A(0, 1) = 2 : B(1, 2) = 3
        Dim Product As Matrix3D = A * B
        ' With A(0,1) = 2 and B(1,2) = 3 on identity matrices, entry (0,2) of A*B is A(0,1)*B(1,2)
        ' = 6, and entry (0,1) is A(0,1)*B(1,1) = 2.
        Assert.Equal(6.0, Product(0, 2))
        Assert.Equal(2.0, Product(0, 1))
        Assert.Equal(0.0, Product(5, 0))
        Dim M2 As New Matrix2D
        M2(0, 0) = 1 : M2(1, 1) = 1 : M2(2, 2) = 1
        ' With format "0" and False, each row is written in braces with ":" between values.
        Assert.Equal("{{1:0:0}{0:1:0}{0:0:1}}", M2.ToStringFormat("0", False))
    End Sub

    <Fact>
    Public Sub MathExt_IntervalAndTolerance()
        Assert.True(MathExt.IsInIntervall(5, 0, 10, 0.001))
        ' 10.0005 is outside 0..10 but within the tolerance 0.001, so it is accepted; 10.01 and
        ' -0.01 miss the bounds by 0.01 and are rejected.
        Assert.True(MathExt.IsInIntervall(10.0005, 0, 10, 0.001))
        Assert.False(MathExt.IsInIntervall(10.01, 0, 10, 0.001))
        Assert.False(MathExt.IsInIntervall(-0.01, 0, 10, 0.001))
        ' A difference of 1e-8 is below the tolerance 1e-7; a difference of 1e-3 is not.
        Assert.True(MathExt.EqualWithTolerance(1.0, 1.00000001, 0.0000001))
        Assert.False(MathExt.EqualWithTolerance(1.0, 1.001, 0.0000001))
    End Sub

    <Fact>
    Public Sub Logging_LevelsAndIndentsToTextFile()
        Dim LogFile As String = Path.Combine(NewTempDir(), "test.log")
        Dim Log As New VALRETIA.Framework.IO.Logging(VALRETIA.Framework.IO.Logging.LogMethod.LogDebugOnly)
        ' The method given to the constructor can be switched afterwards, and it is checked in
        ' both directions.
        Log.LoggingMethod = VALRETIA.Framework.IO.Logging.LogMethod.LogToTextfile
        Assert.Equal(VALRETIA.Framework.IO.Logging.LogMethod.LogToTextfile, Log.LoggingMethod)
        Dim DebugOnly As New VALRETIA.Framework.IO.Logging(VALRETIA.Framework.IO.Logging.LogMethod.LogToTextfile)
        DebugOnly.LoggingMethod = VALRETIA.Framework.IO.Logging.LogMethod.LogDebugOnly
        Assert.Equal(VALRETIA.Framework.IO.Logging.LogMethod.LogDebugOnly, DebugOnly.LoggingMethod)
        Log.LoggingFilename = LogFile
        Log.LoggingLevelMax = 5000
        Log.LoggingIndentString = "."
        Log.ShowIndents = True
        Log.StartLog("Testlauf")
        Log.WriteLog("Haupt", 2500, "sichtbar")
        ' LoggingLevelMax is 5000, so level 6000 is dropped while 5000 on 597 is still written;
        ' the limit is inclusive.
        Log.WriteLog("Haupt", 6000, "zu hoch")
        ' Per the asserts, IndentLog writes "Enter Unter" one "." deeper, the following WriteLog
        ' without name or level inherits (Unter[2500]), and UnindentLog writes "Leave Unter".
        Log.IndentLog("Unter", 2500)
        Log.WriteLog("innen")
        Log.UnindentLog()
        Log.WriteLog("Haupt", 5000, "wieder aussen")

        Dim Text As String = File.ReadAllText(LogFile)
        Assert.Contains("--- Testlauf", Text)
        Assert.Contains(":(Haupt[2500]) sichtbar", Text)
        Assert.DoesNotContain("zu hoch", Text)
        Assert.Contains(":.(Unter[2500]) Enter Unter", Text)
        Assert.Contains(":.(Unter[2500]) innen", Text)
        Assert.Contains(":.(Unter[2500]) Leave Unter", Text)
        Assert.Contains(":(Haupt[5000]) wieder aussen", Text)
        ' KillLog returns True and removes the log file.
        Assert.True(Log.KillLog())
        Assert.False(File.Exists(LogFile))
    End Sub

    <Fact>
    Public Sub LoggingHelper_EmbeddedConfigWithIndentConverter()
        Dim LogFile As String = Path.Combine(NewTempDir(), "log4net.log")
        ' The global log4net property is set before LoadEmbeddedConfig, so the loaded
        ' configuration can resolve it when it creates its appenders.
        log4net.GlobalContext.Properties("TestLogFile") = LogFile
        VALRETIA.Framework.IO.LoggingHelper.LoadEmbeddedConfig("VALRETIA.Framework.Tests", "log4net.config", GetType(FrameworkTests).Assembly)
        Dim Logger As log4net.ILog = log4net.LogManager.GetLogger(GetType(FrameworkTests))
        VALRETIA.Framework.IO.VALRETIAIndentConverter.IndentChar = "."c
        ' Indent 3 with IndentChar "." yields the "..." prefix expected on 626; the Debug line
        ' falls below INFO and is not written.
        VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 3UI
        Logger.Info("eingerückt")
        VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 0UI
        Logger.Warn("ohne Einzug")
        Logger.Debug("unter INFO")
        ' Shutdown flushes and closes the appenders, so the file is complete before it is read.
        log4net.LogManager.Shutdown()

        Dim Lines() As String = File.ReadAllLines(LogFile)
        Assert.Equal({"INFO |...eingerückt", "WARN |ohne Einzug"}, Lines)
    End Sub

    <Fact>
    Public Sub NLS_TextsSubstitutesAndReturnCodes()
        Dim Dir As String = NewTempDir()
        ' VB string literals have no escapes, so "\n" reaches the file as backslash-n, which NLS
        ' turns into CrLf. " 120" keeps its leading space, which GetNLInt trims, and only the
        ' first "=" of the Plain line splits name from text.
        File.WriteAllText(Path.Combine(Dir, "Probe.de-DE.lng"),
            "; Kommentar" & vbLf & vbLf &
            "[Msg]" & vbLf &
            "Hello=Hallo %1, %2 Maße\nTschüß" & vbLf &
            "Plain=Ohne = Platzhalter" & vbLf &
            "[Main.Form]" & vbLf &
            "Width= 120" & vbLf &
            "Title=Fenster" & vbLf, New System.Text.UTF8Encoding(False))
        Dim Nls As New NLS
        Dim RC As Integer = -1
        Nls.AppName = "Probe"
        Nls.LangFilePath = Dir
        ' Setting Language loads the file at once, so AppName and LangFilePath must be set first.
        Nls.Language = "de-DE"
        Assert.Equal("", Nls.LastError)
        Assert.Equal("de-DE", Nls.Language)
        Assert.Equal("Probe.de-DE.lng", Nls.LangFileName)

        ' gefunden, Ersetzungen einzeln und als Array, "\n", Schlüssel mit Punkt im Abschnitt
        Assert.Equal("Hallo Anna, 3 Maße" & vbCrLf & "Tschüß", Nls.GetNLString("Msg.Hello", RC, "Anna", "3"))
        Assert.Equal(0, RC)
        Assert.Equal("Hallo Bert, 4 Maße" & vbCrLf & "Tschüß", Nls.GetNLString("Msg.Hello", RC, New String() {"Bert", "4"}))
        Assert.Equal(0, RC)
        Assert.Equal("Ohne = Platzhalter", Nls.GetNLString("Msg.Plain"))
        ' The key splits at its last dot, so "Main.Form.Title" finds section "Main.Form", name
        ' "Title".
        Assert.Equal("Fenster", Nls.GetNLString("Main.Form.Title", RC))
        Assert.Equal(120, Nls.GetNLInt("Main.Form.Width", RC))
        Assert.Equal(0, RC)
        ' 1: Schlüssel fehlt, 2: Ersetzungen passen nicht, 3: keine ganze Zahl
        Assert.Equal("", Nls.GetNLString("Msg.Missing", RC))
        Assert.Equal(1, RC)
        Assert.Equal(0, Nls.GetNLInt("Main.Missing", RC))
        Assert.Equal(1, RC)
        ' With one substitute, %2 stays as written, and the highest number 2 differs from the
        ' count 1, giving RC 2.
        Assert.Equal("Hallo Anna, %2 Maße" & vbCrLf & "Tschüß", Nls.GetNLString("Msg.Hello", RC, "Anna"))
        Assert.Equal(2, RC)
        ' Plain has no placeholder, so the highest number is 0, which differs from the one
        ' substitute and gives RC 2.
        Nls.GetNLString("Msg.Plain", RC, "zuviel")
        Assert.Equal(2, RC)
        Assert.Equal(0, Nls.GetNLInt("Main.Form.Title", RC))
        Assert.Equal(3, RC)

        ' fehlende Sprachdatei
        Nls.Language = "fr-FR"
        Assert.Contains("Probe.fr-FR.lng", Nls.LastError)
        Assert.Equal("", Nls.Language)
        Nls.GetNLString("Main.Form.Title", RC)
        Assert.Equal(1, RC)
    End Sub

    <Fact>
    Public Sub ProgramOptions_PrivateOptionSavedAndReadBack()
        Dim Dir As String = NewTempDir()
        ' A GUID subkey keeps registry runs apart; the Finally block removes the whole test key.
        Dim RegPath As String = "Software\VALRETIA_Test\" & Guid.NewGuid.ToString("N")
        Try
            ' The same save-and-read-back sequence runs for file storage and for registry storage.
            For Each OptType As ProgramOptions.OptTypePrivate In {ProgramOptions.OptTypePrivate.ConfigFile, ProgramOptions.OptTypePrivate.Registry}
                Dim StorePath As String = If(OptType = ProgramOptions.OptTypePrivate.Registry, RegPath, Dir)
                Dim First As New ProgramOptions
                First.PrivateOptType = OptType
                First.PrivatePath = StorePath
                First.AddPrivateOption(New TestUserOptions)
                First.InitializePrivate()
                Dim Mine As TestUserOptions = First.GetPrivateOptionByType(GetType(TestUserOptions))
                Assert.Equal(100, Mine.Width)            ' noch nichts gespeichert: Vorgaben
                Mine.Width = 250
                Mine.Caption = "Geändert"
                First.SaveMyUserChanges()
                Assert.Equal("", First.LastError)
                ' Loading fails when the encoding in the XML declaration does not match the bytes,
                ' so this checks that the declaration from Utf8StringWriter matches the UTF-8
                ' file.
                If OptType = ProgramOptions.OptTypePrivate.ConfigFile Then
                    ' die Datei gibt die Kodierung an, in der sie geschrieben ist
                    Call New System.Xml.XmlDocument().Load(Path.Combine(Dir, GetType(TestUserOptions).FullName & ".xml"))
                End If

                ' A second instance with a fresh default object reads the stored values, which
                ' replace that object; a type that was never registered returns Nothing.
                Dim Second As New ProgramOptions
                Second.PrivateOptType = OptType
                Second.PrivatePath = StorePath
                Second.AddPrivateOption(New TestUserOptions)
                Second.InitializePrivate()
                Dim ReadBack As TestUserOptions = Second.GetPrivateOptionByType(GetType(TestUserOptions))
                Assert.Equal(250, ReadBack.Width)
                Assert.Equal("Geändert", ReadBack.Caption)
                Assert.Null(Second.GetPrivateOptionByType(GetType(TestGlobalOptions)))
            Next

            ' globale Vorgaben <GlobalPath>\<ShortName>.xml
            Assert.False(New ProgramOptions(Dir, "Probe", GetType(TestGlobalOptions)).HasGlobalPrefs)
            ' The earlier instance found no file, so HasGlobalPrefs was False; global options are
            ' read only in the constructor, so a new instance is needed after writing the file.
            File.WriteAllText(Path.Combine(Dir, "Probe.xml"),
                "<?xml version=""1.0"" encoding=""utf-8""?><TestGlobalOptions><Commands><string>Cmd1</string><string>Cmd2</string></Commands></TestGlobalOptions>")
            Dim GlobalOpt As New ProgramOptions(Dir, "Probe", GetType(TestGlobalOptions))
            Assert.True(GlobalOpt.HasGlobalPrefs)
            Assert.Equal({"Cmd1", "Cmd2"}, CType(GlobalOpt.GlobalOptions, TestGlobalOptions).Commands)
        Finally
            ' With False, a missing key does not throw; this runs even when an assertion fails.
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\VALRETIA_Test", False)
        End Try
    End Sub

End Class
