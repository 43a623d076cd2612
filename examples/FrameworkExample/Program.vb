' Example of the framework library: a few calls of each part, printing what they give.
' Run it from the repository's folder (it reads dist/Languages/ClsTab.en-US.lng).
Imports VALRETIA.Framework.Geometry
Imports VALRETIA.Framework.IO

''' <summary>A private option, saved and read back with Config.ProgramOptions.</summary>
Public Class ExampleOptions
    Public Property Width As Integer = 100
End Class

Module Program

    Sub Main()
        ' Geometrie: y = 1 und x = 2 schneiden sich in (2,1); (3,4) liegt 3 von y = 1 entfernt
        Dim Horizontal As New Line2D(New Point2D(0, 1), New Point2D(1, 1))
        Dim Vertical As New Line2D(New Point2D(2, 0), New Point2D(2, 5))
        Console.WriteLine("Intersection: " & Horizontal.PointIntersectWithLine(Vertical).ToStringFormat("0.###"))
        Console.WriteLine("Distance of (3,4) to y = 1: " & Horizontal.DistanceFromPoint(New Point2D(3, 4)))
        Console.WriteLine("(0,1) to the direction (1,0) from (0,0): " & New Point2D(0, 0).PointPositonToVectorPoint(New Point2D(0, 1), New Point2D(1, 0)).ToString)
        Console.WriteLine("(3,4) to the circle (0,0) r 5: " & New Circle2D(0, 0, 5).PointIsInside(New Point2D(3, 4)).ToString)
        Console.WriteLine("(0,2) turned so that the direction at 90 degrees is +x: " & New Point2D(0, 2).RotatePoint(System.Math.PI / 2).ToStringFormat("0.###"))
        Console.WriteLine("(1,0.25) from (4,1) to (0,0): " & New Point2D(1, 0.25).ParameterOfPointOnLineFromPointToPoint(New Point2D(4, 1), New Point2D(0, 0)))

        ' MathExt
        Console.WriteLine("10.0005 in [0, 10] within 0.001: " & VALRETIA.Framework.Math.MathExt.IsInIntervall(10.0005, 0, 10, 0.001))

        ' Logging in eine Textdatei, mit Stufen und Einrückung
        Dim LogFile As String = Path.Combine(Path.GetTempPath(), "FrameworkExample.log")
        Dim Log As New Logging(Logging.LogMethod.LogToTextfile)
        Log.LoggingFilename = LogFile
        Log.LoggingLevelMax = 5000
        Log.ShowIndents = True
        Log.StartLog("Example")
        Log.WriteLog("Main", 2500, "written")
        Log.WriteLog("Main", 6000, "above LoggingLevelMax, not written")
        Log.IndentLog("Sub", 2500)
        Log.WriteLog("indented")
        Log.UnindentLog()
        Console.WriteLine("Log file " & LogFile & ":")
        Console.Write(File.ReadAllText(LogFile))

        ' log4net mit der eingebetteten Konfiguration und dem Einrückungs-Converter
        LoggingHelper.LoadEmbeddedConfig("FrameworkExample", "log4net.config", GetType(Program).Assembly)
        VALRETIAIndentConverter.Indent = 2UI
        log4net.LogManager.GetLogger(GetType(Program)).Info("indented by 2")
        log4net.LogManager.Shutdown()

        ' Text aus einer Sprachdatei
        Dim Nls As New VALRETIA.Framework.Text.NLS
        Nls.AppName = "ClsTab"
        Nls.LangFilePath = Path.Combine("dist", "Languages")
        Nls.Language = "en-US"
        Console.WriteLine("NLS " & Nls.LangFileName & ": " & Nls.GetNLString("MessageText.NoPreferenceFile", 0, "ClsTab.xml") & Nls.LastError)

        ' eine private Option speichern und wieder lesen
        Dim Opt As New VALRETIA.Framework.Config.ProgramOptions
        Opt.PrivatePath = Path.Combine(Path.GetTempPath(), "FrameworkExample")
        Opt.AddPrivateOption(New ExampleOptions With {.Width = 250})
        Opt.SavePrivate()
        Dim ReadBack As New VALRETIA.Framework.Config.ProgramOptions
        ReadBack.PrivatePath = Opt.PrivatePath
        ReadBack.AddPrivateOption(New ExampleOptions)
        ReadBack.InitializePrivate()
        Console.WriteLine("Option read back from " & Opt.PrivatePath & ": Width = " & ReadBack.GetPrivateOptionByType(GetType(ExampleOptions)).Width)
    End Sub

End Module
