Imports System.Globalization
Imports System.Reflection
Imports SolidEdgeDraft_VALRETIA

''' <summary>
''' Einstellungen der Passmaßtabelle. Längen in Metern (wie im Blatt), Schriftgrad als Texthöhe.
''' Die Einstellungen werden als Attributsatz am Blatt gespeichert (eine Eigenschaft je Attribut)
''' und in ClsTab.xml mit denselben Namen abgelegt.
''' </summary>
Public Class TolTableProperties
    Implements IAutoDockAttributes

    ''' <summary>
    ''' This is the key of the attribute set on the sheet. HasPasTabAttributes,
    ''' ReadPasTabAttributes, SavePasTabAttributes and ClearPasTabAttributes all use it, so sets
    ''' saved under any other name are not found.
    ''' </summary>
    Public Const ATTRIBUTE_SET_NAME As String = "VALRETIA_ClsTab"

    ''' <summary>
    ''' Values are stored as integers (GetValueText writes CInt), and frmMain maps list index i to
    ''' value i. The numbers must therefore stay as they are and match the order of the language
    ''' entries TableForm1 to TableForm5.
    ''' </summary>
    Public Enum TableForm
        Tolerances = 0
        Limits = 1
        TolerancesLimits = 2
        ToleranceUpperLower = 3
        UpperLower = 4
    End Enum

    ''' <summary>
    ''' DockPosition casts this enum numerically to SE_Table.TablePositionType, so each value must
    ''' equal the value for the same corner there; the corner also selects which offset pair
    ''' applies.
    ''' </summary>
    Public Enum TablePosition
        TopLeft = 0
        TopRight = 1
        BottomLeft = 2
        BottomRight = 3
    End Enum

    Public Enum DimFilterConstants
        OnlyClasses = 0
        OnlyTolerances = 1
        TolerancesAndClasses = 2
    End Enum

    '   Spaltenbreiten
    Public Property BreiteMass As Double = 0.025
    ''' <summary>
    ''' Lengths are in meters: 0.015 is 15 mm.
    ''' </summary>
    Public Property BreiteAbmass As Double = 0.015
    Public Property BreiteHoechstmass As Double = 0.02
    Public Property BreiteMindestmass As Double = 0.02
    Public Property BreiteGrenzmass As Double = 0.02
    '   Spaltenausrichtung
    Public Property HAlignMass As SE_Table.TextAlignType = SE_Table.TextAlignType.Left
    Public Property HAlignAbmass As SE_Table.TextAlignType = SE_Table.TextAlignType.Center
    Public Property HAlignHoechstmass As SE_Table.TextAlignType = SE_Table.TextAlignType.Right
    Public Property HAlignMindestmass As SE_Table.TextAlignType = SE_Table.TextAlignType.Right
    Public Property HAlignGrenzmass As SE_Table.TextAlignType = SE_Table.TextAlignType.Right
    '   Tabellenform und Lage
    Public Property TabellenForm As TableForm = TableForm.TolerancesLimits
    Public Property SelectPos As TablePosition = TablePosition.TopRight
    Public Property AutoAlign As Boolean = False
    Public Property ColumnHeaderAtTop As Boolean = True
    ''' <summary>
    ''' There is one offset pair per corner: LeftT/TopL for TopLeft, RightT/TopR for TopRight,
    ''' LeftB/BottomL for BottomLeft and RightB/BottomR for BottomRight.
    ''' </summary>
    Public Property LeftT As Double = 0.02
    Public Property TopL As Double = 0.01
    Public Property RightT As Double = 0.01
    Public Property TopR As Double = 0.01
    Public Property LeftB As Double = 0.02
    Public Property BottomL As Double = 0.01
    Public Property RightB As Double = 0.01
    Public Property BottomR As Double = 0.01
    '   Aussehen
    Public Property LineHeight As Double = 0.006
    Public Property RandOffset As Double = 0.0005
    Public Property Schriftart As String = "Arial"
    ''' <summary>
    ''' This is the text height in meters, so 0.0035 means 3.5 mm.
    ''' </summary>
    Public Property Schriftgrad As Double = 0.0035
    Public Property Schriftfarbe As Integer = 0
    Public Property LineColor As Integer = 0
    Public Property LineWidth As Double = 0.00025
    '   zweite Sprache der Überschriften
    Public Property SecondLanguage As String = ""
    Public Property SecondLanguageScale As Double = 0.7
    ''' <summary>
    ''' Five header texts, stored joined with "|"; a text that contains "|" comes back as more
    ''' entries than were saved.
    ''' </summary>
    Public Property TextHeadersSecLang As String() = {"", "", "", "", ""}
    '   Runden, Sortierung, Filter
    Public Property RundenMass As Integer = 2
    Public Property RundenToleranz As Integer = 3
    Public Property RundenGrenze As Integer = 3
    Public Property SortAscending As Boolean = True
    Public Property Filter As DimFilterConstants = DimFilterConstants.TolerancesAndClasses
    '   Werte für die WPF-Oberfläche
    Public Property BreiteMassWPF As Double
    Public Property BreiteAbmassWPF As Double
    Public Property BreiteHoechstmassWPF As Double
    Public Property BreiteMindestmassWPF As Double
    Public Property BreiteGrenzmassWPF As Double
    Public Property LineHeightWPF As Double

    ''' <summary>
    ''' This is private and reachable only through IAutoDockAttributes; StoredProperties does not
    ''' see it because it is not public.
    ''' </summary>
    Private ReadOnly Property DockPosition As SE_Table.TablePositionType Implements IAutoDockAttributes.DockPosition
        Get
            ' Numeric cast: TopRight (1) becomes the TablePositionType value 1.
            Return CType(SelectPos, SE_Table.TablePositionType)
        End Get
    End Property

    Public Function ShallowCopy() As TolTableProperties
        ' MemberwiseClone copies values and strings, but the TextHeadersSecLang array is shared
        ' with the original, so changing one of its elements changes both objects.
        Return DirectCast(Me.MemberwiseClone, TolTableProperties)
    End Function

#Region "gespeicherte Werte"

    ''' <summary>
    ''' Die gespeicherten Eigenschaften: alle öffentlichen, les- und schreibbaren.
    ''' </summary>
    Friend Shared Function StoredProperties() As PropertyInfo()
        ' Every public, readable and writable instance property is included, the WPF values among
        ' them, so a new property of that kind is saved and read without further code.
        Return GetType(TolTableProperties).GetProperties(BindingFlags.Public Or BindingFlags.Instance) _
            .Where(Function(p) p.CanRead AndAlso p.CanWrite).ToArray
    End Function

    '   Wert als Text (invariant; Listen mit "|" getrennt)
    Friend Function GetValueText(ByVal Prop As PropertyInfo) As String
        Dim Value As Object = Prop.GetValue(Me, Nothing)
        ' Example: {"A", "", "B"} becomes "A||B".
        If Prop.PropertyType Is GetType(String()) Then Return String.Join("|", CType(Value, String()))
        ' Enums are written as numbers: TopRight gives "1".
        If Prop.PropertyType.IsEnum Then Return CInt(Value).ToString(CultureInfo.InvariantCulture)
        ' Invariant culture keeps the point as decimal separator, so 0.0035 stays "0.0035" on a
        ' German system; Booleans become "True" or "False".
        Return Convert.ToString(Value, CultureInfo.InvariantCulture)
    End Function

    Friend Sub SetValueText(ByVal Prop As PropertyInfo, ByVal Text As String)
        If Prop.PropertyType Is GetType(String()) Then
            ' An empty text gives the one-element array {""}, not five entries.
            Prop.SetValue(Me, Text.Split("|"c), Nothing)
        ElseIf Prop.PropertyType.IsEnum Then
            ' Integer.Parse throws on text that is not a number; Enum.ToObject accepts any
            ' integer, defined or not.
            Prop.SetValue(Me, [Enum].ToObject(Prop.PropertyType, Integer.Parse(Text, CultureInfo.InvariantCulture)), Nothing)
        Else
            ' ChangeType covers Double, Integer, Boolean and String; text it cannot convert raises
            ' an exception that leaves ReadPasTabAttributes.
            Prop.SetValue(Me, Convert.ChangeType(Text, Prop.PropertyType, CultureInfo.InvariantCulture), Nothing)
        End If
    End Sub

    Public Shared Function HasPasTabAttributes(ByVal ThisSheet As Sheet) As Boolean
        Return ThisSheet.IsAttributeSetPresent(ATTRIBUTE_SET_NAME)
    End Function

    ''' <summary>
    ''' Liest die am Blatt gespeicherten Einstellungen; fehlende Attribute behalten den Vorgabewert.
    ''' Nothing, wenn das Blatt keine hat.
    ''' </summary>
    Public Shared Function ReadPasTabAttributes(ByVal ThisSheet As Sheet) As TolTableProperties
        If Not HasPasTabAttributes(ThisSheet) Then Return Nothing
        Dim AttrSet As SolidEdgeFramework_VALRETIA.AttributeSet = ThisSheet.AttributeSets.Item(ATTRIBUTE_SET_NAME)
        ' Reading starts from the defaults, so attributes missing on the sheet keep their default
        ' values.
        Dim Result As New TolTableProperties
        Dim Prop As PropertyInfo

        For Each Attr As SolidEdgeFramework_VALRETIA.Attribute In AttrSet
            ' Attributes whose name matches no public property are skipped.
            Prop = GetType(TolTableProperties).GetProperty(Attr.Name)
            If Prop IsNot Nothing AndAlso Prop.CanWrite Then
                Result.SetValueText(Prop, Convert.ToString(Attr.Value, CultureInfo.InvariantCulture))
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Speichert die Einstellungen am Blatt; ein vorhandener Attributsatz wird ersetzt.
    ''' </summary>
    Public Shared Sub SavePasTabAttributes(ByVal ThisSheet As Sheet, ByVal PasTabAttr As TolTableProperties)
        ' The old set is removed first so that attributes of properties that no longer exist do
        ' not remain in it.
        ClearPasTabAttributes(ThisSheet)
        Dim AttrSet As SolidEdgeFramework_VALRETIA.AttributeSet = ThisSheet.AttributeSets.Add(ATTRIBUTE_SET_NAME)

        For Each Prop As PropertyInfo In StoredProperties()
            ' Every value goes in as a Unicode string through GetValueText, the counterpart of the
            ' SetValueText used when reading.
            AttrSet.Add(Prop.Name, SolidEdgeConstant_VALRETIA.AttributeTypeConstants.seStringUnicode).Value = PasTabAttr.GetValueText(Prop)
        Next
    End Sub

    Public Shared Sub ClearPasTabAttributes(ByVal ThisSheet As Sheet)
        If HasPasTabAttributes(ThisSheet) Then
            ThisSheet.AttributeSets.Remove(ATTRIBUTE_SET_NAME)
        End If
    End Sub

#End Region

End Class
