' Builds a tolerance table on the active draft sheet from the sheet's dimensions and draws it
' through the SE_Table object held by ClsToolCommands. InitObjects must run first: it stores the
' active sheet in _CurrentSheet, sets the document's distance unit to code 17 after remembering
' the old one, and creates the five table columns. PasTab_Zeichnen then runs GetDimData,
' PrepareTable, GetTablePosition and FillTolerancesToTable in that order before drawing. Table
' settings are read from and written to the sheet or its background through TolTableProperties.
' ReleaseObjects restores the unit, releases the COM references and clears the shared sheet state.
Imports VALRETIA.SolidEdge
Imports VALRETIA.SolidEdge.Basic
Imports SolidEdgeDraft_VALRETIA
Imports System.Text
Imports System.Runtime.CompilerServices

Friend Module TolTabelle

#Region "Variable für Maßeinheit etc."

    ''' <summary>
    ''' Sheet taken from the active document by InitObjects and shared by every later method. Most
    ''' methods return early or do nothing while it is Nothing.
    ''' </summary>
    Private _CurrentSheet As Sheet
    ''' <summary>
    ''' Unit settings of the draft document. They are kept so that ReleaseObjects can restore the
    ''' distance unit and so that FormatLength and ParseLength format with the same settings.
    ''' </summary>
    Private _UOMmm As SolidEdgeFramework_VALRETIA.UnitsOfMeasure
    ''' <summary>
    ''' Distance unit code that was set before InitObjects changed it. ReleaseObjects writes it
    ''' back.
    ''' </summary>
    Private _UOMOriginalUnit As Integer = 0


    ''' <summary>
    ''' Set from SETable.TableOnSheet in InitObjects and GetDraftInfo. It becomes True after
    ''' PasTab_Zeichnen draws the table and False after Delete_PasTab or ReleaseObjects.
    ''' </summary>
    Public IsTableOnSheet As Boolean = False

#End Region

    ''' <summary>
    ''' Grundinitialisierungen
    ''' </summary>
    ''' <param name="TCmd"></param>
    ''' <remarks></remarks>
    Public Sub InitObjects(ByVal TCmd As ClsToolCommands)

        Dim _Doc As DraftDocument
        ' DirectCast throws if the active document is not a draft, and nothing here catches it, so
        ' callers must only start the tool on a draft.
        _Doc = DirectCast(TCmd.SEApplication.ActiveDocument, DraftDocument)

        '#Bug 39 L.02- Bez17 2014-07-29
        ' Maßeinheit ermitteln und auf mm (17) stellen 
        _UOMmm = _Doc.UnitsOfMeasure
        ' The original unit is read before anything is overwritten so that ReleaseObjects can set
        ' it back.
        _UOMOriginalUnit = _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units

        ' The unit is written only when it differs, so a document that already uses code 17 is
        ' left unchanged.
        If _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units <> 17 Then
            _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = 17
        End If

        With TCmd.SETable

            '#Bug 39 L.02- Bez15 2014-07-30
            ' Alle Spalten der Tabelle anlegen und mit dem Text belegen,
            ' wobei sowohl die Anzahl an Spalten als auch deren Bez. in den sprachspez. Dateien
            ' definiert wird...
            '-----------------------------------------------------------------------
            .LayerName = TABLE_LAYER_NAME
            ' Column indices 0 to 4 are used directly by PrepareTable, FillRow and the width
            ' correction methods. Changing this count requires changing all of them.
            .ColumnCount = 5

            For i As Integer = 0 To .ColumnCount - 1
                ' Header keys are numbered from 1. For example, i = 0 reads "Table.Header1" and i
                ' = 4 reads "Table.Header5".
                .Headers(i).Text = TCmd.NLS.GetNLString("Table.Header" & (i + 1).ToString)
            Next
            '-----------------------------------------------------------------------

            _CurrentSheet = _Doc.ActiveSheet

            ' The flag reflects whether SETable finds an existing table on the captured sheet at
            ' initialisation time.
            IsTableOnSheet = .TableOnSheet(_CurrentSheet)

        End With

        ' Only the local document reference is dropped. The sheet stays referenced through
        ' _CurrentSheet until ReleaseObjects runs.
        _Doc = Nothing

    End Sub


    ''' <summary>
    ''' Counterpart to InitObjects. It must run after it, because it reads _UOMmm and
    ''' _UOMOriginalUnit, which InitObjects sets.
    ''' </summary>
    Public Sub ReleaseObjects()

        '#Bug 39 L.02- Bez17 2014-07-29 


        If _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units <> _UOMOriginalUnit Then
            ' Restores the distance unit the user had before the tool switched it to code 17.
            _UOMmm.Item(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance).Units = _UOMOriginalUnit
        End If

        ToolBase.ReleaseCOM(_UOMmm)

        '-----------------------------------------------------------------------
        ToolBase.ReleaseCOM(_CurrentSheet)
        ' After the sheet is cleared, the methods that guard on _CurrentSheet do nothing until
        ' InitObjects runs again.
        _CurrentSheet = Nothing
        IsTableOnSheet = False
        '-----------------------------------------------------------------------
    End Sub

    ''' <summary>
    ''' Löschen der fertig gestellten Toleranz-Tabelle
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Delete_PasTab(ByVal TCmd As ClsToolCommands)

        ' Without a captured sheet nothing is deleted, but the flag below is still reset.
        If _CurrentSheet IsNot Nothing Then
            'Delete Table on active sheet
            _CurrentSheet.Application.ScreenUpdating = False


            '#Bug40 L.03- Bez15 2014-07-31
            TCmd.SETable.DeleteTable(_CurrentSheet.Background)

            ' The table is removed from both the background and the sheet itself, because it can
            ' have been drawn on either.
            TCmd.SETable.DeleteTable(_CurrentSheet)
            _CurrentSheet.Application.ScreenUpdating = True

        End If
        IsTableOnSheet = False
    End Sub


    ''' <summary>
    ''' Erstellen der Toleranztabelle
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PasTab_Zeichnen(ByVal TCmd As ClsToolCommands, ByVal TabAttributes As TolTableProperties, ByRef ProgrBar As System.Windows.Forms.ProgressBar)

        'F.01
        'Get Data
        Dim FilterMode As TolTableProperties.DimFilterConstants

        ' Collected dimension entries. Their count later sizes the auto-docked table.
        Dim _TolList As DimTolList

        FilterMode = TabAttributes.Filter

        ' Dimension data must be gathered before positioning, because GetTablePosition needs the
        ' row count.
        _TolList = GetDimData(TCmd, _CurrentSheet, TabAttributes, FilterMode)

        ' Column widths, row height and header layout must be set before rows are added, because
        ' FillTolerancesToTable copies RowHeight into each new row.
        PrepareTable(TabAttributes, TCmd.SETable)

        ' The row count is passed so that automatic docking can take the table height into
        ' account.
        GetTablePosition(TCmd, _CurrentSheet, TabAttributes, _TolList.TolList.Count)

        ' Rows are built in memory on SETable. Nothing appears on the sheet until DrawTable runs.
        FillTolerancesToTable(_TolList, TCmd.SETable, TabAttributes)

        'Draw Table

        '#Bug40 L.03- Bez15 2014-07-31
        _CurrentSheet.Application.ScreenUpdating = False
        ' A table kept on the background is removed first, so it does not remain beside the newly
        ' drawn one.
        TCmd.SETable.DeleteTable(_CurrentSheet.Background)
        TCmd.SETable.DrawTable(_CurrentSheet)
        _CurrentSheet.Application.ScreenUpdating = True

        IsTableOnSheet = True

        ' Reactivates the sheet the table was drawn on.
        _CurrentSheet.Activate()

    End Sub


    ''' <summary>
    ''' Blattgröße holen usw.
    ''' </summary>
    ''' <param name="TCmd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetDraftInfo(ByVal TCmd As ClsToolCommands) As String

        ' Builds a multi-line info text: the background name, a localized dimensions label, and
        ' the sheet height and width. Any failure while reading the document is swallowed, so for
        ' a non-draft document only the label is returned.
        Dim _Doc As DraftDocument
        Dim _Sheet As Sheet
        Dim _SheetSetup As SheetSetup = Nothing
        Dim RC As Integer
        Dim Result As String = ""

        Try
            _Doc = DirectCast(TCmd.SEApplication.ActiveDocument, DraftDocument)
            _Sheet = _Doc.ActiveSheet
            _SheetSetup = _Sheet.SheetSetup

            Result = _Sheet.Background.Name & vbLf
            ' This checks the document's current active sheet, which can differ from _CurrentSheet
            ' captured by InitObjects.
            IsTableOnSheet = TCmd.SETable.TableOnSheet(_Sheet)
        Catch ex As Exception
        End Try

        With TCmd.NLS
            Result &= .GetNLString("FormMainTab1.Dimensions", RC)

            ' The size lines are added only when the sheet setup could be read inside the Try
            ' block.
            If _SheetSetup IsNot Nothing Then
                ' FormatLength depends on _UOMmm. Before InitObjects has run, it falls back to the
                ' plain number text through its Catch.
                Result &= vbLf & .GetNLString("FormMainTab1.SheetHeight", RC, {FormatLength(_SheetSetup.SheetHeight)})
                Result &= vbLf & .GetNLString("FormMainTab1.SheetWidth", RC, {FormatLength(_SheetSetup.SheetWidth)})
            End If
        End With

        Return Result

    End Function

#Region "Arbeiten mit der Toleranztabelle"


    ''' <summary>
    ''' Tells the caller where GetSavedPassTabAttributes found stored table settings.
    ''' </summary>
    Public Enum PasTabSaveLocation
        NotFound
        OnSheet
        OnBackgroundSheet
    End Enum


    ''' <summary>
    ''' Returns True only when the captured sheet is a working section. It returns False for a
    ''' background section, for a missing sheet and for any exception while reading the section.
    ''' </summary>
    Public Function IsSheetAllowedForPMTable() As Boolean

        Dim SectionType As Section = Nothing
        Dim PMAllowed As Boolean

        If _CurrentSheet Is Nothing Then Return False

        PMAllowed = False
        Try
            SectionType = _CurrentSheet.Section
            PMAllowed = (SectionType.Type = SheetSectionTypeConstants.igWorkingSection)
            ' Exit Try still passes through Finally, so the section reference is released on the
            ' success path too.
            Exit Try
        Catch ex As Exception

        Finally
            ToolBase.ReleaseCOM(SectionType)
        End Try

        Return PMAllowed

    End Function

    ''' <summary>
    ''' Daten aus Hintergrundblatt lesen
    ''' </summary>
    ''' <param name="SaveLocation"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSavedPassTabAttributes(ByRef SaveLocation As PasTabSaveLocation) As TolTableProperties

        ' Lookup order on a working sheet: first the sheet itself, then its background, but only
        ' if the background is visible. On a background section, the attributes stored on that
        ' sheet are reported as OnBackgroundSheet.
        Dim Background As Sheet = Nothing
        Dim SectionType As Section = Nothing
        Dim TabProps As TolTableProperties = Nothing

        ' Starts as NotFound, so any path that finds nothing, including a swallowed exception
        ' before a match, reports NotFound.
        SaveLocation = PasTabSaveLocation.NotFound

        If _CurrentSheet IsNot Nothing Then
            Try
                SectionType = _CurrentSheet.Section

                Select Case SectionType.Type
                    Case SheetSectionTypeConstants.igWorkingSection
                        'Sheet => _CurrentSheet or Background
                        If TolTableProperties.HasPasTabAttributes(_CurrentSheet) Then
                            SaveLocation = PasTabSaveLocation.OnSheet
                            TabProps = TolTableProperties.ReadPasTabAttributes(_CurrentSheet)
                            ' Leaving the Try with GoTo still runs the Finally block, so the COM
                            ' references are released before returning.
                            GoTo _Exit
                        ElseIf _CurrentSheet.BackgroundVisible Then
                            Background = _CurrentSheet.Background
                            If Background IsNot Nothing Then
                                If TolTableProperties.HasPasTabAttributes(Background) Then
                                    SaveLocation = PasTabSaveLocation.OnBackgroundSheet
                                    TabProps = TolTableProperties.ReadPasTabAttributes(Background)
                                    ' Attributes can be detected but still fail to read. That case
                                    ' is reported as NotFound with a Nothing result.
                                    If TabProps Is Nothing Then SaveLocation = PasTabSaveLocation.NotFound
                                End If
                            End If
                        End If
                    Case SheetSectionTypeConstants.igBackgroundSection
                        'Background => _CurrentSheet
                        If TolTableProperties.HasPasTabAttributes(_CurrentSheet) Then
                            SaveLocation = PasTabSaveLocation.OnBackgroundSheet
                            TabProps = TolTableProperties.ReadPasTabAttributes(_CurrentSheet)
                            ' Attributes found on a background sheet itself are reported as a
                            ' background save location.
                            GoTo _Exit
                        End If
                End Select
            Catch ex As Exception

            Finally
                ToolBase.ReleaseCOM(SectionType)
                ToolBase.ReleaseCOM(Background)
            End Try
        Else
            ' Without InitObjects there is no sheet to search, so the result is Nothing with
            ' NotFound.
            Return Nothing
        End If
_Exit:
        Return TabProps
    End Function

    ''' <summary>
    ''' Daten ins Blatt oder in den Hintergrund schreiben
    ''' </summary>
    ''' <param name="PasTabAttr"></param>
    ''' <remarks></remarks>
    Public Sub SavePassTabAttributes(ByVal PasTabAttr As TolTableProperties, ByVal SaveToBackground As Boolean)

        ' Mirrors the lookup in GetSavedPassTabAttributes so that saved settings are found again.
        ' On a working sheet, SaveToBackground chooses between the sheet and its background. On a
        ' background section, the sheet itself is always the target.
        Dim Background As Sheet = Nothing
        Dim SectionType As Section = Nothing

        If _CurrentSheet IsNot Nothing Then
            Try
                SectionType = _CurrentSheet.Section
                Select Case SectionType.Type
                    Case SheetSectionTypeConstants.igWorkingSection
                        'Sheet
                        If Not SaveToBackground Then
                            'This => _CurrentSheet
                            TolTableProperties.SavePasTabAttributes(_CurrentSheet, PasTabAttr)
                        ElseIf _CurrentSheet.BackgroundVisible Then
                            'This => _CurrentSheet.Background
                            Background = _CurrentSheet.Background
                            ' If SaveToBackground is set but the background is hidden or missing,
                            ' nothing is saved and no error is raised.
                            If Background IsNot Nothing Then
                                TolTableProperties.SavePasTabAttributes(Background, PasTabAttr)
                            End If
                        End If
                    Case SheetSectionTypeConstants.igBackgroundSection
                        'Background => _CurrentSheet
                        TolTableProperties.SavePasTabAttributes(_CurrentSheet, PasTabAttr)
                    ' Other section types are ignored and nothing is written.
                    Case Else
                End Select
            Catch ex As Exception
            Finally
                ToolBase.ReleaseCOM(SectionType)
                ToolBase.ReleaseCOM(Background)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Removes stored attributes only from a working sheet. Background sheets and the background of
    ''' the current sheet keep theirs.
    ''' </summary>
    Public Sub ClearWorkingPassTabAttributes()
        If _CurrentSheet Is Nothing Then Exit Sub

        Dim SectionType As Section = Nothing
        If _CurrentSheet IsNot Nothing Then
            Try
                SectionType = _CurrentSheet.Section
                If SectionType.Type = SheetSectionTypeConstants.igWorkingSection Then
                    TolTableProperties.ClearPasTabAttributes(_CurrentSheet)
                End If
            Catch ex As Exception
            Finally
                ToolBase.ReleaseCOM(SectionType)
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Writes the corrected sizes into the WPF properties and leaves the stored widths untouched.
    ''' CorrectColWidths overwrites the stored widths instead. HeaderTexts needs at least five
    ''' entries, and index i belongs to column i.
    ''' </summary>
    Sub CorrectColWidthAndHeight(TabAttributes As TolTableProperties, HeaderTexts As List(Of String))
        'Connection to _tolTableProperties
        TabAttributes.BreiteMassWPF = CorrectColWidth(TabAttributes, HeaderTexts(0), TabAttributes.BreiteMass)
        TabAttributes.BreiteAbmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(1), TabAttributes.BreiteAbmass)
        TabAttributes.BreiteHoechstmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(2), TabAttributes.BreiteHoechstmass)
        TabAttributes.BreiteMindestmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(3), TabAttributes.BreiteMindestmass)
        TabAttributes.BreiteGrenzmassWPF = CorrectColWidth(TabAttributes, HeaderTexts(4), TabAttributes.BreiteGrenzmass)

        ' The row height comes from a measured sample text, not from the configured LineHeight.
        TabAttributes.LineHeightWPF = CorrectRowHeight(TabAttributes)
    End Sub

    ''' <summary>
    ''' Spaltenbreiten korrigieren (abhängig von Beschriftung)
    ''' </summary>
    ''' <param name="PasTabAttr"></param>
    ''' <param name="HeaderTexts"></param>
    ''' <remarks></remarks>
    Sub CorrectColWidths(PasTabAttr As TolTableProperties, HeaderTexts As List(Of String))
        ' Each width only grows to fit its header text and never shrinks. For example, a header
        ' measuring 18.4 against a stored width of 15 gives 18.4, while a stored width of 25 stays
        ' 25.
        PasTabAttr.BreiteMass = CorrectColWidth(PasTabAttr, HeaderTexts(0), PasTabAttr.BreiteMass)
        PasTabAttr.BreiteAbmass = CorrectColWidth(PasTabAttr, HeaderTexts(1), PasTabAttr.BreiteAbmass)
        PasTabAttr.BreiteHoechstmass = CorrectColWidth(PasTabAttr, HeaderTexts(2), PasTabAttr.BreiteHoechstmass)
        PasTabAttr.BreiteMindestmass = CorrectColWidth(PasTabAttr, HeaderTexts(3), PasTabAttr.BreiteMindestmass)
        PasTabAttr.BreiteGrenzmass = CorrectColWidth(PasTabAttr, HeaderTexts(4), PasTabAttr.BreiteGrenzmass)

    End Sub

#End Region

#Region "Private Methoden"

    ''' <summary>
    ''' Reads every dimension of the sheet into SEDimTolInfo entries and keeps those that pass the
    ''' filter. Tolerance-class details come from the system classes file named by an application
    ''' global parameter.
    ''' </summary>
    Private Function GetDimData(ByVal TCmd As ClsToolCommands, ByRef ThisSheet As Sheet, ByVal TabAttributes As TolTableProperties, ByVal DimFilter As TolTableProperties.DimFilterConstants) As DimTolList
        Dim DimCount As Integer = 0
        Dim TolList As New DimTolList


        Dim sClassesFile As Object
        Dim di As SEDimTolInfo
        Dim dim1 As SolidEdgeFrameworkSupport_VALRETIA.Dimension
        Dim dims As SolidEdgeFrameworkSupport_VALRETIA.Dimensions = Nothing
        Dim dimIndex As Integer
        Dim RC As Integer
        Dim _ErrorText As String
        Dim _strBuilder As StringBuilder

        Try
            dims = ThisSheet.Dimensions
            'Herausfinden, wie viele Maße ausgelesen werden müssen
            DimCount = dims.Count
        Catch ex As Exception
            ' A sheet whose dimensions cannot be read is treated as having none, and an empty list
            ' is returned.
            DimCount = 0
        End Try
        ' Creating Dimensions Table for the active draft
        If DimCount <> 0 Then
            ' Get dimensions data

            sClassesFile = Nothing

            'Leider muss die DFE-Datei (SEClasses) ausgelesen werden, um alle Toleranzinformationen zu bekommen
            TCmd.SEApplication.GetGlobalParameter(SolidEdgeFramework_VALRETIA.ApplicationGlobalConstants.seGlobalStringSystemClasses, sClassesFile)
            ' These settings are shared by SEDimTolInfo, so they apply to every entry created
            ' below and to any later ones.
            SEDimTolInfo.SEClassesFile = sClassesFile.ToString

            SEDimTolInfo.ProcessUnitTolerances = True
            ' Rounding for nominal values, tolerances and limits comes from the table attributes,
            ' so changing them changes every displayed number.
            SEDimTolInfo.ValueDecimals = TabAttributes.RundenMass
            SEDimTolInfo.ToleranceDecimals = TabAttributes.RundenToleranz
            SEDimTolInfo.LimitDecimals = TabAttributes.RundenGrenze
            SEDimInfo.ShowTrailingZeros = True

_FehlerAnzeigen:
            _ErrorText = TCmd.NLS.GetNLString("MessageText.ConvertErrorDim", RC)
            _strBuilder = New StringBuilder

            ' The dimensions collection is indexed from 1 to Count.
            For dimIndex = 1 To DimCount
                dim1 = dims.Item(dimIndex)

                ' Each entry is first read with ReadOriginal, the mode the filter checks work on.
                di = New SEDimTolInfo(dim1, True, SEDimTolInfo.ToleranceClassReadMode.ReadOriginal)

                Select Case DimFilter
                    ' Only dimensions with a tolerance class are kept. A hole/shaft class adds a
                    ' second entry read with ReadEquivalent, so one dimension can produce two
                    ' rows.
                    Case TolTableProperties.DimFilterConstants.OnlyClasses


                        If di.HasClass Then
                            TolList.Add(di)
                            If di IsNot Nothing AndAlso di.HasHoleShaftClass Then
                                di = New SEDimTolInfo(dim1, True, SEDimTolInfo.ToleranceClassReadMode.ReadEquivalent)
                                TolList.Add(di)
                            End If
                        End If

                    ' Keeps dimensions that have a tolerance or a class, with the same extra
                    ' ReadEquivalent entry for hole/shaft classes.
                    Case TolTableProperties.DimFilterConstants.TolerancesAndClasses
                        If di.HasTolerance OrElse di.HasClass Then
                            _strBuilder.AppendLine(_ErrorText & " <" & di.DimValueDisplayed & ">")
                            TolList.Add(di)
                            If di IsNot Nothing AndAlso di.HasHoleShaftClass Then
                                di = New SEDimTolInfo(dim1, True, SEDimTolInfo.ToleranceClassReadMode.ReadEquivalent)
                                TolList.Add(di)
                            End If
                        End If
                    ' Only plain tolerances are kept here, and no equivalent entry is added.
                    ' Dimensions matching no filter case add nothing.
                    Case TolTableProperties.DimFilterConstants.OnlyTolerances
                        If di.HasTolerance Then
                            TolList.Add(di)
                        End If
                End Select

            Next dimIndex
        End If
        Return TolList
    End Function

    ''' <summary>
    ''' Copies layout settings from the attributes onto the table. Header and data rows share the
    ''' same LineHeight.
    ''' </summary>
    Private Sub PrepareTable(ByVal TabAttributes As TolTableProperties, ByRef TolTabelle As SE_Table)
        Dim i As Integer

        With TolTabelle
            .HeaderHeight = TabAttributes.LineHeight
            .RowHeight = TabAttributes.LineHeight

            If Not String.IsNullOrEmpty(TabAttributes.SecondLanguage) Then
                .UseSecondaryHeader = True
                For i = 0 To .ColumnCount - 1
                    TolTabelle.Headers(i).SecondText = TabAttributes.TextHeadersSecLang(i)
                Next
                ' The second-language header is scaled from the first. For example, LineHeight 5
                ' with scale 0.8 gives a second header height of 4.
                .SecondHeaderHeight = .HeaderHeight * TabAttributes.SecondLanguageScale
                .SecondTextScale = TabAttributes.SecondLanguageScale
            Else
                .UseSecondaryHeader = False
            End If

            .Padding = TabAttributes.RandOffset
            .Font = TabAttributes.Schriftart
            .FontSize = TabAttributes.Schriftgrad
            .FontColor = TabAttributes.Schriftfarbe
            .LineColor = TabAttributes.LineColor
            .LineWidth = TabAttributes.LineWidth

            ' Fixed column order: 0 nominal value with class, 1 tolerance, 2 upper size, 3 lower
            ' size, 4 limits. FillRow fills cells in the same order.
            .Headers(0).Width = TabAttributes.BreiteMass
            .Headers(1).Width = TabAttributes.BreiteAbmass
            .Headers(2).Width = TabAttributes.BreiteHoechstmass
            .Headers(3).Width = TabAttributes.BreiteMindestmass
            .Headers(4).Width = TabAttributes.BreiteGrenzmass

            .Headers(0).TextHAlign = TabAttributes.HAlignMass
            .Headers(1).TextHAlign = TabAttributes.HAlignAbmass
            .Headers(2).TextHAlign = TabAttributes.HAlignHoechstmass
            .Headers(3).TextHAlign = TabAttributes.HAlignMindestmass
            .Headers(4).TextHAlign = TabAttributes.HAlignGrenzmass

            ' Only columns 1 to 4 are switched here. Column 0 keeps whatever Show state it already
            ' has, and a form not listed leaves all columns unchanged.
            Select Case TabAttributes.TabellenForm
                Case TolTableProperties.TableForm.Tolerances
                    .Headers(1).Show = True
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = False

                Case TolTableProperties.TableForm.Limits
                    .Headers(1).Show = False
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = True

                Case TolTableProperties.TableForm.TolerancesLimits
                    .Headers(1).Show = True
                    .Headers(2).Show = False
                    .Headers(3).Show = False
                    .Headers(4).Show = True

                Case TolTableProperties.TableForm.ToleranceUpperLower
                    .Headers(1).Show = True
                    .Headers(2).Show = True
                    .Headers(3).Show = True
                    .Headers(4).Show = False

                Case TolTableProperties.TableForm.UpperLower
                    .Headers(1).Show = False
                    .Headers(2).Show = True
                    .Headers(3).Show = True
                    .Headers(4).Show = False

            End Select

            ' The table reference point follows the chosen sheet corner. GetTablePosition computes
            ' the coordinates for the same corner.
            If TabAttributes.SelectPos = TolTableProperties.TablePosition.TopLeft Then
                .ReferencePointPosition = SE_Table.TablePositionType.TopLeft
            ElseIf TabAttributes.SelectPos = TolTableProperties.TablePosition.TopRight Then
                .ReferencePointPosition = SE_Table.TablePositionType.TopRight
            ElseIf TabAttributes.SelectPos = TolTableProperties.TablePosition.BottomLeft Then
                .ReferencePointPosition = SE_Table.TablePositionType.BottomLeft
            ElseIf TabAttributes.SelectPos = TolTableProperties.TablePosition.BottomRight Then
                .ReferencePointPosition = SE_Table.TablePositionType.BottomRight
            End If

            If TabAttributes.ColumnHeaderAtTop Then
                .HeaderDisplay = SE_Table.HeaderDisplayType.HeaderTop
            Else
                .HeaderDisplay = SE_Table.HeaderDisplayType.HeaderBottom
            End If
            If Not String.IsNullOrEmpty(TabAttributes.SecondLanguage) Then
                .UseSecondaryHeader = True
            End If

        End With
    End Sub

    ''' <summary>
    ''' Sets StartX and StartY either by automatic docking or from the edge offsets for the chosen
    ''' corner. Right and top offsets are measured back from the sheet width and height.
    ''' </summary>
    Private Sub GetTablePosition(ByVal TCmd As ClsToolCommands, ByRef ThisSheet As Sheet, ByVal TabAttributes As TolTableProperties, ByVal DimCount As Integer)
        Dim TopY As Double
        Dim LeftX As Double

        If TabAttributes.AutoAlign Then
            ' Automatic docking receives the row count and the current table width so it can place
            ' the whole table.
            AutoDoc.GetAutoDockPosition(ThisSheet, TabAttributes, LeftX, TopY, TCmd.SETable(DimCount), TCmd.SETable.Width)
        Else
            '*** relative Position - Top-Left-Corner
            Dim SSetup As SheetSetup = ThisSheet.SheetSetup

            Select Case TabAttributes.SelectPos
                Case TolTableProperties.TablePosition.BottomLeft
                    LeftX = TabAttributes.LeftB
                    TopY = TabAttributes.BottomL
                Case TolTableProperties.TablePosition.TopLeft
                    LeftX = TabAttributes.LeftT
                    ' For a top position, the Y value is taken one line height below the offset.
                    ' For example, sheet height 297, TopL 10 and LineHeight 5 give 282.
                    TopY = SSetup.SheetHeight - TabAttributes.TopL - TabAttributes.LineHeight
                Case TolTableProperties.TablePosition.TopRight
                    ' For a right position, X is measured from the right edge. For example, sheet
                    ' width 420 and RightT 10 give 410.
                    LeftX = SSetup.SheetWidth - TabAttributes.RightT
                    TopY = SSetup.SheetHeight - TabAttributes.TopR - TabAttributes.LineHeight
                Case TolTableProperties.TablePosition.BottomRight
                    LeftX = SSetup.SheetWidth - TabAttributes.RightB
                    TopY = TabAttributes.BottomR
            End Select
            ToolBase.ReleaseCOM(SSetup)
        End If
        TCmd.SETable.StartX = LeftX
        TCmd.SETable.StartY = TopY
    End Sub

    ''' <summary>
    ''' Rebuilds all rows from the list. The row order depends on both SortAscending and whether the
    ''' table hangs from the top or stands on the bottom.
    ''' </summary>
    Private Sub FillTolerancesToTable(ByVal DimList As DimTolList, ByVal TolTabelle As SE_Table, ByVal TabAttributes As TolTableProperties)
        ' Clearing first keeps a redraw from appending to the rows of a previous run.
        TolTabelle.ClearRows()
        'Anzeigerichtung ermitteln
        Dim SortToAscending As Boolean
        If TabAttributes.SortAscending Then
            ' With SortAscending, list order is used for top positions and reversed for bottom
            ' ones. For example, SortAscending with BottomLeft gives False here, so the loop runs
            ' from the last entry down to the first.
            SortToAscending = ((TabAttributes.SelectPos = TolTableProperties.TablePosition.TopLeft) Or (TabAttributes.SelectPos = TolTableProperties.TablePosition.TopRight))
        Else
            SortToAscending = Not ((TabAttributes.SelectPos = TolTableProperties.TablePosition.TopLeft) Or (TabAttributes.SelectPos = TolTableProperties.TablePosition.TopRight))
        End If


        Dim rowIndex As Integer
        Dim NewRow As SE_Table.RowInfo


        If SortToAscending Then
            For rowIndex = 0 To DimList.TolList.Count - 1
                NewRow = TolTabelle.AddRow
                NewRow.Height = TolTabelle.RowHeight
                ' Values are taken by position in the list's stored order.
                FillRow(NewRow, DimList.TolList.Values(rowIndex))
            Next rowIndex
        Else
            For rowIndex = DimList.TolList.Count - 1 To 0 Step -1
                NewRow = TolTabelle.AddRow
                NewRow.Height = TolTabelle.RowHeight
                FillRow(NewRow, DimList.TolList.Values(rowIndex))
            Next rowIndex
        End If
    End Sub

    ''' <summary>
    ''' Every cell is filled, whichever columns are shown. PrepareTable's Show flags decide what
    ''' becomes visible.
    ''' </summary>
    Private Sub FillRow(ByVal row As SE_Table.RowInfo, ByVal DInfo As SEDimTolInfo)
        With DInfo
            row.RowCells(0).Text = DInfo.DimValueDisplayed & " " & DInfo.Class
            ' Upper and lower values share one cell on two lines, and IsHalf marks that cell as
            ' holding two lines.
            row.RowCells(1).Text = .UpperTolString & vbLf & .LowerTolString
            row.RowCells(1).IsHalf = True
            row.RowCells(2).Text = .UpperLimitString
            row.RowCells(3).Text = .LowerLimitString
            row.RowCells(4).Text = .UpperLimitString & vbLf & .LowerLimitString
            row.RowCells(4).IsHalf = True
        End With
    End Sub

    ''' <summary>
    ''' Measures the header text, padded by one space on each side, with the table font. Returns the
    ''' larger of that width and TestValue. If measuring fails, the width stays 0, so TestValue is
    ''' returned.
    ''' </summary>
    Private Function CorrectColWidth(ByVal TabAttributes As TolTableProperties, ByVal TestText As String, ByVal TestValue As Double) As Double
        Dim BoxWidth As Double
        Dim BoxHeight As Double

        GetMinimumTextBoxSize(TabAttributes, " " & TestText & " ", TabAttributes.Schriftart, TabAttributes.Schriftgrad, BoxWidth, BoxHeight)

        If BoxWidth > TestValue Then
            Return BoxWidth
        Else : Return TestValue
        End If
    End Function

    ''' <summary>
    ''' Uses "MM" as a sample line. Returns 0 when no sheet is captured or measuring fails, because
    ''' BoxHeight then keeps its default.
    ''' </summary>
    Public Function CorrectRowHeight(ByVal TabAttributes As TolTableProperties) As Double
        Dim BoxWidth As Double
        Dim BoxHeight As Double

        GetMinimumTextBoxSize(TabAttributes, "MM", TabAttributes.Schriftart, TabAttributes.Schriftgrad, BoxWidth, BoxHeight)

        Return BoxHeight
    End Function

    ''' <summary>
    ''' Measures text by creating a temporary text box on the captured sheet at the origin, reading
    ''' its size and deleting it. The outputs are left unchanged when no sheet is captured or a step
    ''' fails.
    ''' </summary>
    Private Sub GetMinimumTextBoxSize(ByVal TabAttributes As TolTableProperties, ByVal TestText As String, ByVal Schriftart As String, ByVal Schriftgrad As Double, ByRef BoxWidth As Double, ByRef BoxHeight As Double)
        If _CurrentSheet Is Nothing Then Exit Sub
        Dim TextBoxes As SolidEdgeFrameworkSupport_VALRETIA.TextBoxes = Nothing
        Dim TempTextBox As SolidEdgeFrameworkSupport_VALRETIA.TextBox = Nothing
        Try
            TextBoxes = _CurrentSheet.TextBoxes
            TempTextBox = TextBoxes.Add(0, 0, 0)
            'a textbox has an Edit and a GraphicObject object
            TempTextBox.Edit.Font = Schriftart
            TempTextBox.Edit.TextSize = Schriftgrad
            TempTextBox.BorderOffset = TabAttributes.RandOffset
            TempTextBox.Text = TestText
            TempTextBox.PlacementType = SolidEdgeFrameworkSupport_VALRETIA.TextPlacementTypeConstants.igTextPlacementOnBox
            'add the border offset on both sides to get the padded width and height
            BoxWidth = TempTextBox.Width + 2 * TempTextBox.BorderOffset
            BoxHeight = TempTextBox.Height + 2 * TempTextBox.BorderOffset
            ' Delete the text box
            TempTextBox.Delete()
        Catch ex As System.Exception
            ' A failed setting must not leave the measuring text box on the sheet.
            If TempTextBox IsNot Nothing Then
                Try
                    TempTextBox.Delete()
                Catch
                End Try
            End If
        Finally
            ' Only the text box reference is released here. The TextBoxes collection reference is
            ' not passed to ReleaseCOM.
            ToolBase.ReleaseCOM(TempTextBox)
        End Try
    End Sub

    ''' <summary>
    ''' Formats a length with the document's unit settings. If _UOMmm is unset or formatting fails,
    ''' the raw number text is returned instead.
    ''' </summary>
    Public Function FormatLength(ByVal Value As Double) As String
        Try
            Return _UOMmm.FormatUnit(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance, Value).ToString
        Catch ex As Exception
            Return Value.ToString
        End Try
    End Function

    ''' <summary>
    ''' Parses text with the document's unit settings. Any failure returns 0, which cannot be told
    ''' apart from a real entry of zero.
    ''' </summary>
    Public Function ParseLength(ByVal Text As String) As Double
        Try
            Return _UOMmm.ParseUnit(SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance, Text)
        Catch ex As Exception
            Return 0
        End Try
    End Function

#End Region

End Module
