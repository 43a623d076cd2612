/*
 * Turns a Solid Edge dimension into display strings for its value, fit class and upper and lower
 * tolerance. GetDimTolStrings sorts the dimension by display type and the caller's filter, then
 * asks GetDimTolerances for the value, class and tolerances. GetDimTolerances hands the lookup to
 * an external routine together with the static fits-file path SE_ClassesFile. The value is
 * formatted through the document's UnitsOfMeasure by ConvertDoubleToLength, and the tolerances by
 * FormatValueZeros. SE_ClassesFile is shared by every call, so set it before any tolerance lookup;
 * ConvertLengthToDouble parses the other way.
 */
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
        /// Static, so one path is shared by every caller in the process; it starts as an empty
        /// string and is passed unchanged to each tolerance lookup.
        /// </summary>
        private static string _SE_ClassesFile = "";

        public static string SE_ClassesFile
        {
            get { return _SE_ClassesFile; }
            set { _SE_ClassesFile = value; }
        }
        /// <summary>
        /// Only toleranced dimensions are filtered by this choice; reference-like dimensions skip
        /// it and depend on ShowAllDims alone.
        /// </summary>
        public enum DimFilterSelection
        {
            TolerancesAndClasses = 1,
            OnlyClasses = 2,
            OnlyTolerances = 3,
        }
        #endregion

        /// <summary>
        /// Returns false to skip the dimension when it is blank, has value 0, is reference-like
        /// while ShowAllDims is false, or is excluded by DimFilter; otherwise it returns true even
        /// if the tolerance lookup failed. Every out string starts as empty, and a failed lookup
        /// leaves "?" in both tolerance strings.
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

            // Nominal, basic, reference and the three hole/shaft display types count as
            // reference-like: only their value is reported. Tolerance, limits, unit tolerance and
            // the class types reach the default case and count as toleranced.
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

            // For reference-like dimensions no tolerance lookup runs, so tclass stays empty and
            // only the raw dimension value is used.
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
                        // On failure the "?" markers stay in the outputs, because the formatting
                        // below only overwrites tolerances when success is true.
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
                        // A dimension counts as a class fit if it uses the standard limit-and-fit
                        // tolerance or displays as class fit or class and tolerance. OnlyClasses
                        // keeps just these, and OnlyTolerances below drops exactly these.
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
            // An empty class string is treated as failure even when the lookup returned true. In
            // that case the tolerance strings stay empty rather than "?", while the value is still
            // shown.
            if (tclass == "")
                success = false;

            if (!ThisIsARefdim)
            {
                if (success != false)
                {
                    DimValue = ConvertDoubleToLength(UOM, Value, ValueDecimals, ShowValUnits);
                    // "--" is a non-empty class result, so it passes the success test above, but
                    // it is reported as an empty class.
                    if (tclass == "--")
                        TolClass = "";
                    else
                        TolClass = tclass;
                    // Only positive tolerances get an explicit "+"; zero and negative values come
                    // straight from the formatter, which supplies the minus sign. With
                    // ToleranceDecimals 3, 0.02 gives "+0.020", 0 gives "0.000" and -0.01 gives
                    // "-0.010".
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
                    // Failure path: the value is still formatted from whatever the lookup wrote to
                    // Value, and TolClass stays empty.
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
        /// <summary>
        /// Reads ValueString as a distance through the document's units and returns it in the units
        /// used internally by UnitsOfMeasure, the reverse of ConvertDoubleToLength.
        /// </summary>
        public static double ConvertLengthToDouble(SolidEdgeFramework_VALRETIA.UnitsOfMeasure UOM, string ValueString)
        {
            int UnitType = (int)SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance;
            double RetVal = (double)UOM.ParseUnit(UnitType, ValueString);
            return RetVal;
        }
        public static string ConvertDoubleToLength(SolidEdgeFramework_VALRETIA.UnitsOfMeasure UOM, double Value, int DecimalLength, Boolean ShowUnits)
        {
            string RetString = "";
            object precision = null;
            int UnitType=(int)SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance;

            // A negative value returns an empty string instead of being formatted.
            if (Value >= 0)
            {
                int z;
                // DecimalLength 0 to 7 selects the matching precision constant; any other value,
                // including negatives or 8 and up, falls back to two decimals.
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
                // Units are removed by cutting at the last space, so "12.50 mm" becomes "12.50".
                // If there is no space (z is -1) or the only space is at index 0, the string is
                // left unchanged.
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
        /// Wraps the shared lookup and supplies the static SE_ClassesFile path, so all callers use
        /// the same fits table.
        /// </summary>
        private static bool GetDimTolerances(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, out double ReturnValue, out string TolClass, out double UpperTol, out double LowerTol)
        {
            // The logic (and the fits table reader SEClassFits) lives in VALRETIASolidEdgeBasic.
            return VALRETIA.SolidEdge.Basic.SEDimTolInfo.GetDimTolerances(SEDim, _SE_ClassesFile, false, out ReturnValue, out TolClass, out UpperTol, out LowerTol);
        }

        /// <summary>
        /// Builds "{0:0." followed by DecimalPlaces "#" signs, so trailing zeros are dropped. With
        /// 3 places, 1.5 gives "1.5" and 1.23456 gives "1.235". A negative count makes
        /// StringBuilder.Insert throw, and string.Format uses the current culture's decimal
        /// separator.
        /// </summary>
        private static string FormatValue(double Value, int DecimalPlaces)
        {
            string format;
            StringBuilder sb = new StringBuilder("");
            sb.Insert(0, "#", DecimalPlaces);
            format = "{0:0." + sb.ToString() + "}";
            return string.Format(format, Value);
        }
        /// <summary>
        /// Same as FormatValue but pads with "0" placeholders, so the number of decimals is fixed.
        /// With 3 places, 0.02 gives "0.020" and -0.0104 gives "-0.010". With 0 places the format
        /// is "{0:0.}", which rounds to a whole number.
        /// </summary>
        private static string FormatValueZeros(double Value, int DecimalPlaces)
        {
            string format;
            StringBuilder sb = new StringBuilder("");
            sb.Insert(0, "0", DecimalPlaces);
            format = "{0:0." + sb.ToString() + "}";
            return string.Format(format, Value);
        }
    }
}
