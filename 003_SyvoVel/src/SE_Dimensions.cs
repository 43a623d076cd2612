using System;
using System.Linq;
using System.Text;
using System.IO;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace SyvoVel
{
    class SE_Dimensions
    {
        #region SE_DimensionDisplayTypeConstants
        private const DimDispTypeConstants DDTNominal = DimDispTypeConstants.igNominal;
        private const DimDispTypeConstants DDTBasic = DimDispTypeConstants.igBasic;
        private const DimDispTypeConstants DDTReference = DimDispTypeConstants.igReference;
        private const DimDispTypeConstants DDTBlank = DimDispTypeConstants.igBlank;
        private const DimDispTypeConstants DDTTolerance = DimDispTypeConstants.igTolerance;
        private const DimDispTypeConstants DDTLimits = DimDispTypeConstants.igLimits;
        private const DimDispTypeConstants DDTUnitTolerance = DimDispTypeConstants.igUnitTolerance;
        private const DimDispTypeConstants DDTClassfit = DimDispTypeConstants.igClassfit;
        private const DimDispTypeConstants DDTClassAndTolerance = DimDispTypeConstants.igClassAndTolerance;
        private const DimDispTypeConstants DDTClassAndLimits = DimDispTypeConstants.igClassAndLimits;
        private const DimDispTypeConstants DDTHoleShaft = DimDispTypeConstants.igHoleShaft;
        private const DimDispTypeConstants DDTHoleShaftAndToleraces = DimDispTypeConstants.igHoleShaftAndToleranecs;
        private const DimDispTypeConstants DDTHoleShaftTolerancesOnly = DimDispTypeConstants.igHoleShaftTolerancesOnly;
        #endregion
        #region Properties
        /// <summary>
        /// Path of the tab-separated fits table. It must be set before any class lookup, because
        /// every lookup opens this file.
        /// </summary>
        private static string _SE_ClassesFile = "";

        public static string SE_ClassesFile
        {
            get { return _SE_ClassesFile; }
            set { _SE_ClassesFile = value; }
        }
        /// <summary>
        /// Selects which toleranced dimensions GetDimTolStrings reports. Reference dimensions are
        /// governed by ShowAllDims instead.
        /// </summary>
        public enum DimFilterSelection
        {
            TolerancesAndClasses = 1,
            OnlyClasses = 2,
            OnlyTolerances = 3,
        }
        #endregion

        /// <summary>
        /// Fills the four output strings for one dimension. Returns false only for blank,
        /// zero-valued, filtered-out or hidden reference dimensions.
        /// </summary>
        public static Boolean GetDimTolStrings(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim,
                                               SolidEdgeFramework_VALRETIA.UnitsOfMeasure UOM,
                                               Boolean ShowAllDims,
                                               DimFilterSelection DimFilter,
                                               int ValueDecimals,
                                               int ToleranceDecimals,
                                               Boolean ShowValUnits,
                                               out string DimValue,
                                               out string TolClass,
                                               out string UpperTolerance,
                                               out string LowerTolerance)
        {
            bool success = false;
            double Value = 0, LowTol = 0, UpperTol = 0;
            string tclass = "";
            DimValue = "";
            TolClass = "";
            UpperTolerance = "";
            LowerTolerance = "";
            Value = 0; UpperTol = 0; LowTol = 0;
            bool ThisIsARefdim = false;

            // Nominal, basic, reference and the hole/shaft types are handled as reference
            // dimensions, with the value only and no tolerance lookup. Blank dimensions are never
            // output.
            switch (SEDim.DisplayType)
            {
                case DimDispTypeConstants.igNominal:
                    ThisIsARefdim = true;
                    break;
                case DimDispTypeConstants.igBasic:
                    ThisIsARefdim = true;
                    break;
                case DimDispTypeConstants.igReference:
                    ThisIsARefdim = true;
                    break;
                case DimDispTypeConstants.igBlank:
                    return false;
                case DimDispTypeConstants.igHoleShaft:
                    ThisIsARefdim = true;
                    break;
                case DimDispTypeConstants.igHoleShaftTolerancesOnly:
                    ThisIsARefdim = true;
                    break;
                case DimDispTypeConstants.igHoleShaftAndToleranecs:
                    ThisIsARefdim = true;
                    break;
                default:
                    break;
            }

            // DimValue == 0 als schutz gegen kreismasse
            if (SEDim.Value == 0)
            {
                return false;
            }

            // Reference dimensions appear only when ShowAllDims is set. They skip the filter
            // completely.
            if (ThisIsARefdim)
            {
                if (ShowAllDims)
                {
                    Value = SEDim.Value;
                }
                else
                    return false;
            }
            else
            {
                switch (DimFilter)
                {
                    case DimFilterSelection.TolerancesAndClasses:
                        if (GetDimTolerances(SEDim, out Value, out tclass, out UpperTol, out LowTol))
                            success = true;
                        else
                        {
                            UpperTolerance = "?";
                            LowerTolerance = "?";
                            success = false;
                        }
                        break;
                    case DimFilterSelection.OnlyClasses:
                        // Counts as a class dimension if it uses standard limit-and-fit
                        // tolerancing or is displayed as classfit or class-and-tolerance.
                        // OnlyTolerances below excludes exactly the same set.
                        if ((SEDim.UseStandardLimitAndFitTolerance) || (SEDim.DisplayType == DimDispTypeConstants.igClassfit) || (SEDim.DisplayType == DimDispTypeConstants.igClassAndTolerance))
                        {
                            if (GetDimTolerances(SEDim, out Value, out tclass, out UpperTol, out LowTol))
                                success = true;
                            else
                            {
                                UpperTolerance = "?";
                                LowerTolerance = "?";
                                success = false;
                            }
                        }
                        else
                            return false;
                        break;
                    case DimFilterSelection.OnlyTolerances:
                        if ((SEDim.UseStandardLimitAndFitTolerance) || (SEDim.DisplayType == DimDispTypeConstants.igClassfit) || (SEDim.DisplayType == DimDispTypeConstants.igClassAndTolerance))
                            return false;
                        if (GetDimTolerances(SEDim, out Value, out tclass, out UpperTol, out LowTol))
                            success = true;
                        else
                        {
                            UpperTolerance = "?";
                            LowerTolerance = "?";
                            success = false;
                        }
                        break;
                    default:
                        break;
                }
            }
            // An empty class means that no tolerance lookup produced a symbol. Plain tolerances
            // still pass here, since GetDimTolerances sets "--" for them.
            if (tclass == "")
                success = false;

            if (!ThisIsARefdim)
            {
                if (success != false)
                {
                    DimValue = ConvertDoubleToLength(UOM, Value, ValueDecimals, ShowValUnits);
                    if (tclass == "--")
                        TolClass = "";
                    else
                        TolClass = tclass;
                    // Positive deviations get a leading "+"; zero and negative ones are formatted
                    // as they are. FormatValueZeros pads to a fixed number of decimals, so 0.021
                    // with 3 decimals gives "+0.021".
                    if (UpperTol > 0)
                        UpperTolerance = "+" + FormatValueZeros(UpperTol, ToleranceDecimals);
                    else if (UpperTol == 0)
                        UpperTolerance = FormatValueZeros(UpperTol, ToleranceDecimals);
                    else
                        UpperTolerance = FormatValueZeros(UpperTol, ToleranceDecimals);
                    if (LowTol > 0)
                        LowerTolerance = "+" + FormatValueZeros(LowTol, ToleranceDecimals);
                    else if (LowTol == 0)
                        LowerTolerance = FormatValueZeros(LowTol, ToleranceDecimals);
                    else
                        LowerTolerance = FormatValueZeros(LowTol, ToleranceDecimals);
                }
                else
                {
                    // On failure the value is still filled in, and the tolerances keep "?" or stay
                    // empty.
                    DimValue = ConvertDoubleToLength(UOM, Value, ValueDecimals, ShowValUnits);
                    if (tclass == "--")
                        TolClass = "";
                }
            }
            else
            {
                // Value ist ein Ref-Maß
                DimValue = ConvertDoubleToLength(UOM, Value, ValueDecimals, ShowValUnits);
                if (tclass == "--")
                    TolClass = "";
            }
            return true;        // besser immer true - sonst gibt es zu viel Ausgabe
        }
        public static double ConvertLegthToDouble(SolidEdgeFramework_VALRETIA.UnitsOfMeasure UOM, string ValueString)
        {
            int UnitType = (int)SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance;
            double RetVal = (double)UOM.ParseUnit(UnitType, ValueString);
            return RetVal;
        }
        /// <summary>
        /// Negative values return an empty string. A DecimalLength outside 0 to 7 falls back to two
        /// decimals.
        /// </summary>
        public static string ConvertDoubleToLength(SolidEdgeFramework_VALRETIA.UnitsOfMeasure UOM, double Value, int DecimalLength, Boolean ShowUnits)
        {
            string RetString = "";
            object precision = null;
            int UnitType=(int)SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance;

            if (Value >= 0)
            {
                int z;
                switch (DecimalLength)
                {
                    case 0:
                        precision = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igDistancePrecisionOne;
                        break;
                    case 1:
                        precision = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igDistancePrecisionOneDec;
                        break;
                    case 2:
                        precision = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igDistancePrecisionTwoDec;
                        break;
                    case 3:
                        precision = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igDistancePrecisionThreeDec;
                        break;
                    case 4:
                        precision = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igDistancePrecisionFourDec;
                        break;
                    case 5:
                        precision = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igDistancePrecisionFiveDec;
                        break;
                    case 6:
                        precision = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igDistancePrecisionSixDec;
                        break;
                    case 7:
                        precision = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igDistancePrecisionSevenDec;
                        break;
                    default:
                        precision = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igDistancePrecisionTwoDec;
                        break;
                }
                RetString = UOM.FormatUnit(UnitType, Value, precision).ToString();
                // Removes the unit by cutting at the last space. If there is no space, or the
                // space is the first character, the text is left as it is.
                if (!ShowUnits)
                {
                    z = RetString.LastIndexOf(" ");
                    if (z > 0)
                        RetString = RetString.Substring(0, z);
                }
                return RetString;
            }
            return "";
        }

        /// <summary>
        /// Reads the nominal and deviations either from the fits table, for class dimensions, or
        /// from the dimension's own tolerance text. Returns true when both deviations parsed.
        /// </summary>
        private static bool GetDimTolerances(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, out double ReturnValue, out string TolClass, out double UpperTol, out double LowerTol)
        {
            #region Variablendeklaration
            bool success = false, InCorrect = false;
            string TolHi = "", TolLo = "";
            double TolHiVal, TolLoVal, plusiso;
            SEClassFits sefits = null;
            #endregion

            TolClass = "";
            UpperTol = 0;
            LowerTol = 0;
            ReturnValue = 0;
            ReturnValue = SEDim.Value;
            // plusiso is the nominal times 1000, and it is what the fits table is searched with.
            // The same number is subtracted from absolute limits to turn them into deviations.
            // With a nominal of 0.02 it is 20.
            plusiso = ReturnValue * 1000;

            // erst abfrage ob tolma einer qualitaet sind
            success = SEDim.UseStandardLimitAndFitTolerance;
            if (success)
            {
                if (SEDim.DisplayType == DimDispTypeConstants.igLimits || SEDim.DisplayType == DimDispTypeConstants.igTolerance
                    || SEDim.DisplayType == DimDispTypeConstants.igClassAndLimits || SEDim.DisplayType == DimDispTypeConstants.igClassAndTolerance 
                    || SEDim.DisplayType == DimDispTypeConstants.igClassfit)
                {
                    TolClass = SEDim.PrimaryToleranceSymbol;

                    sefits = new SEClassFits();
                    sefits.FitsFileName = _SE_ClassesFile;
                    InCorrect = !sefits.GetFitTolerance(plusiso, TolClass, out TolHi, out TolLo);
                    sefits = null; // GC
                }
            }
            else  // maßoleranzen
            {
                if (SEDim.DisplayType == DimDispTypeConstants.igTolerance)
                {
                    try
                    {
                        TolHi = SEDim.PrimaryUpperTolerance;
                        TolLo = SEDim.PrimaryLowerTolerance;
                        if (TolHi == null)
                            TolHi = "0";
                        if (TolLo == null)
                            TolLo = "0";
                        // for formatting, insert '-' here
                        if (!TolLo.StartsWith("+") && !TolLo.StartsWith("-"))
                            TolLo = "-" + TolLo;
                    }
                    catch
                    {
                        TolHi = "?";
                        TolLo = "?";
                    }
                }
                else if (SEDim.DisplayType == DimDispTypeConstants.igClassfit || SEDim.DisplayType == DimDispTypeConstants.igClassAndLimits || SEDim.DisplayType == DimDispTypeConstants.igClassAndTolerance)
                {
                    TolClass = SEDim.PrimaryToleranceSymbol;

                    sefits = new SEClassFits();
                    sefits.FitsFileName = _SE_ClassesFile;
                    InCorrect = !sefits.GetFitTolerance(plusiso, TolClass, out TolHi, out TolLo);
                    sefits = null; // GC
                }
                else
                {
                    TolHi = "?";
                    TolLo = "?";
                }
            }

            // A null from the fits table becomes "-". ParseTolerances reads "-" as zero without
            // raising an error.
            if (TolHi == null)
                TolHi = "-";
            if (TolLo == null)
                TolLo = "-";

            // ParseTolerances returns true on failure, so InCorrect is not inverted here. Markers
            // such as "?" or "E" fail to parse and set it.
            InCorrect = ParseTolerances(TolHi, TolLo, out TolHiVal, out TolLoVal);

            if (!InCorrect)
            {
                if (success || (!success && SEDim.DisplayType == DimDispTypeConstants.igClassAndTolerance))
                {
                    TolClass = SEDim.PrimaryToleranceSymbol;
                    if (success && (SEDim.DisplayType == DimDispTypeConstants.igClassAndTolerance))
                    {
                        // When the value read is more than half the nominal, it is taken to be an
                        // absolute limit rather than a deviation, so the nominal is subtracted.
                        // With a nominal of 20, an upper value of 20.021 gives 0.021.
                        if (TolHiVal > plusiso / 2)
                        {
                            UpperTol = Math.Round(Math.Abs(TolHiVal) - plusiso, 5);
                            LowerTol = Math.Round(Math.Abs(TolLoVal) - plusiso, 5);
                        }
                        else
                        {
                            UpperTol = TolHiVal;
                            LowerTol = TolLoVal;
                        }
                    }
                    else if (SEDim.DisplayType == DimDispTypeConstants.igClassAndLimits)
                    {
                        // For class-and-limits, the upper limit minus the nominal gives the upper
                        // deviation. The lower value is added to the nominal, unlike the upper
                        // one.
                        UpperTol = Math.Round(TolHiVal - plusiso, 5);
                        LowerTol = Math.Round(plusiso + TolLoVal, 5);
                    }
                    else
                    {
                        UpperTol = TolHiVal;
                        LowerTol = TolLoVal;
                    }
                }
                else
                {
                    // "--" marks a plain tolerance with no class. GetDimTolStrings turns it into
                    // an empty class string.
                    TolClass = "--";
                    // The same half-nominal test as above, but rounded to 3 places instead of 5.
                    if (SEDim.DisplayType == DimDispTypeConstants.igLimits)
                    {
                        if (TolHiVal > plusiso / 2)
                        {
                            UpperTol = Math.Round(TolHiVal - plusiso, 3);
                            LowerTol = Math.Round(plusiso + TolLoVal, 3);
                        }
                        else
                        {
                            UpperTol = TolHiVal;
                            LowerTol = TolLoVal;
                        }
                    }
                    else
                    {
                        UpperTol = TolHiVal;
                        LowerTol = TolLoVal;
                    }
                }
            }
            else
            {
                // On a parse failure only the symbol is returned. The deviations stay at zero.
                TolClass = SEDim.PrimaryToleranceSymbol;    // fit selected only if no decoding success
            }
            return !InCorrect;
        }

        private static string FormatValue(double Value, int DecimalPlaces)
        {
            string format;
            StringBuilder sb = new StringBuilder("");
            // Builds "{0:0.##…}" with one '#' per place, so trailing zeros are dropped: 1.50 with
            // 2 places gives "1.5".
            sb.Insert(0, "#", DecimalPlaces);
            format = "{0:0." + sb.ToString() + "}";
            return string.Format(format, Value);
        }
        private static string FormatValueZeros(double Value, int DecimalPlaces)
        {
            string format;
            StringBuilder sb = new StringBuilder("");
            // Builds "{0:0.00…}" with fixed zeros: 1.5 with 3 places gives "1.500". With 0 places
            // the format ends in a bare dot.
            sb.Insert(0, "0", DecimalPlaces);
            format = "{0:0." + sb.ToString() + "}";
            return string.Format(format, Value);
        }

        /// <summary>
        /// Returns true when either value fails to parse, so the result reads as "incorrect", not
        /// as success. Commas are changed to dots and parsed as en-US, so "0,05" and "0.05" both
        /// give 0.05. A failed value is returned as 0.
        /// </summary>
        private static bool ParseTolerances(string UpperTol, string LowerTol, out double UpperValue, out double LowerValue)
        {
            // The culture is fixed so the parse does not depend on the machine's decimal
            // separator.
            System.Globalization.CultureInfo enUS = new System.Globalization.CultureInfo("en-US");
            string tstr;
            double dim1, dim2;
            bool InCorrect = false;

            if (UpperTol == "-")
                UpperValue = 0;
            else
            {
                tstr = UpperTol;
                if (tstr.Contains(","))
                    tstr = tstr.Replace(",", ".");

                if (double.TryParse(tstr, System.Globalization.NumberStyles.Number, enUS, out dim1))
                {
                    UpperValue = dim1;
                }
                else
                {
                    UpperValue = 0;
                    InCorrect = true;
                }
            }

            if (LowerTol == "-")
                LowerValue = 0;
            else
            {
                tstr = LowerTol;
                if (tstr.Contains(","))
                    tstr = tstr.Replace(",", ".");

                dim2 = 0;
                if (double.TryParse(tstr, System.Globalization.NumberStyles.Number, enUS, out dim2))
                {
                    LowerValue = dim2;
                }
                else
                {

                    LowerValue = 0;
                    InCorrect = true;
                }
            }

            return InCorrect;
        }
    }

    class SEClassFits
    {
        private LumenWorks.Framework.IO.Csv.CsvReader _csv;

        public string FitsFileName
        {
            get;
            set;
        }

        #region Returns the Upper and Lower Limits from a given Dimensionvalue
        public bool GetFitTolerance(double DimValue, string DimClass, out string UpperTol, out string LowerTol)
        {
            #region "Variables"
            int RowIdx, ClassIdx;
            bool success = false;
            #endregion

            // Opens the fits table fresh on every call, tab-separated with a header row. The first
            // header row supplies the class names that GetColIndexOfKey looks up.
            _csv = new LumenWorks.Framework.IO.Csv.CsvReader(new StreamReader(this.FitsFileName), true, '\t', '\u0014', '\u0014', '\\', LumenWorks.Framework.IO.Csv.ValueTrimmingOptions.None);

            ClassIdx = GetColIndexOfKey(_csv, DimClass);
            RowIdx = GetRowIndexOfKey(_csv, DimValue);

            if (RowIdx >= 0)
            {
                try
                {
                    UpperTol = _csv[RowIdx, ClassIdx];
                    // Each size band takes two rows: the upper deviation is in the row found and
                    // the lower deviation is in the row after it. If the row or column is out of
                    // range, the catch returns "E" for both.
                    LowerTol = _csv[RowIdx + 1, ClassIdx];
                    success = true;
                }
                catch
                {
                    LowerTol = "E";
                    UpperTol = "E";
                }
            }
            else
            {
                LowerTol = "E";
                UpperTol = "E";
            }

            _csv.Dispose();
            _csv = null; // GC

            return success;
        }

        private int GetColIndexOfKey(LumenWorks.Framework.IO.Csv.CsvReader Table, string Key)
        {
            try
            {
                if (Table.HasHeaders)
                {
                    string[] Names = Table.GetFieldHeaders();
                    return Array.IndexOf<string>(Names, Key);
                }
                else
                    return -1;
            }
            catch
            {
                return -1;
            }
        }

        private int GetRowIndexOfKey(LumenWorks.Framework.IO.Csv.CsvReader Table, double Key)
        {
            int i = 0;
            int result;
            // Walks column 0 in steps of two, because every band's second row is its
            // lower-deviation row. The result is -1 if the size lies below the first band or if
            // reading past the last row throws.
            try
            {
                result = IsInInterval(Table[i, 0], Key);
                if (result == -1)
                    return -1;
                else if (result == 0)
                    return i;
                // Moves on while the size is above the band's upper bound. The loop stops at the
                // first band where the size falls inside or below; if it stops below, that gap row
                // is still returned.
                while (result > 0)
                {
                    i = i + 2;
                    result = IsInInterval(Table[i, 0], Key);
                }
                return i;
            }
            catch
            {
                return -1;
            }
        }
        #endregion
        #region Tests if a given value is in a CSV Interval
        /// <summary>
        /// Bands are open at the bottom and closed at the top. With "3~6", a size of 3 returns -1,
        /// 3.5 returns 0, 6 returns 0 and 6.5 returns 1.
        /// </summary>
        private int IsInInterval(string IntervalString, double Val)
        {
            double LowVal, HighVal;
            GetInterval(IntervalString, out LowVal, out HighVal);
            if (Val <= LowVal)
                return -1;
            else if (Val > HighVal)
                return 1;
            else
                return 0;
        }

        /// <summary>
        /// Expects "low~high". Any other shape or unparsable number gives -1 for both, which
        /// IsInInterval treats as "above" for any positive size. double.Parse here follows the
        /// current culture.
        /// </summary>
        private void GetInterval(string IntervalString, out double LowVal, out double HighVal)
        {
            var SubStrings = IntervalString.Split('~');
            if (SubStrings.Length == 2)
            {
                try
                {
                    LowVal = double.Parse(SubStrings[0]);
                    HighVal = double.Parse(SubStrings[1]);
                }
                catch
                {
                    LowVal = -1;
                    HighVal = -1;
                }
            }
            else
            {
                LowVal = -1;
                HighVal = -1;
            }
        }
        #endregion
    }
}
