namespace VALRETIA.SolidEdge.Basic
{
    using System;
    using SolidEdgeFrameworkSupport_VALRETIA;

    /// <summary>
    /// SEDimInfo plus the dimension's tolerance: the class (fit symbol), the upper and lower
    /// deviation in mm and the limits (value plus deviation). Deviations of a class are read from
    /// the fits table SEClassesFile, plain tolerances from the dimension's own tolerance texts.
    /// </summary>
    public class SEDimTolInfo : SEDimInfo
    {
        /// <summary>
        /// Which class of a hole/shaft fit is read: the hole's (ReadOriginal) or the shaft's
        /// (ReadEquivalent). Dimensions without a hole/shaft fit read their one class either way.
        /// </summary>
        public enum ToleranceClassReadMode
        {
            ReadOriginal = 0,
            ReadEquivalent = 1,
        }

        private static string _SEClassesFile = "";
        private static int _ToleranceDecimals = 3;
        private static int _LimitDecimals = 3;
        private string _Class = "";
        private bool _IsToleranced;
        private bool _ValidTolerance;
        private bool _HasTolerance;
        private bool _HasHoleShaftClass;
        private double _UpperTol;
        private double _LowerTol;

        public SEDimTolInfo(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, bool DoGetDisplayValue)
            : this(SEDim, DoGetDisplayValue, ToleranceClassReadMode.ReadOriginal)
        {
        }

        public SEDimTolInfo(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, bool DoGetDisplayValue, ToleranceClassReadMode ReadMode)
            : base(SEDim, DoGetDisplayValue)
        {
            if (SEDim != null)
            {
                this.GetToleranceValues(SEDim, ReadMode);
            }
        }

        /// <summary>
        /// Nominal, basic, reference and blank dimensions have no tolerance. A hole/shaft fit is
        /// looked up with the class chosen by ReadMode; every other type goes through
        /// GetDimTolerances. A failure leaves the deviations unread (strings "?").
        /// </summary>
        private void GetToleranceValues(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, ToleranceClassReadMode ReadMode)
        {
            double nominal, upperTol, lowerTol;
            string tolClass = "";

            try
            {
                switch (SEDim.DisplayType)
                {
                    case DimDispTypeConstants.igNone:
                    case DimDispTypeConstants.igNominal:
                    case DimDispTypeConstants.igBasic:
                    case DimDispTypeConstants.igReference:
                    case DimDispTypeConstants.igBlank:
                        return;

                    case DimDispTypeConstants.igHoleShaft:
                    case DimDispTypeConstants.igHoleShaftAndToleranecs:
                    case DimDispTypeConstants.igHoleShaftTolerancesOnly:
                        this._IsToleranced = true;
                        this._HasHoleShaftClass = true;
                        tolClass = (ReadMode == ToleranceClassReadMode.ReadEquivalent) ? SEDim.ShaftClassString : SEDim.HoleClassString;
                        this._Class = tolClass ?? "";
                        this._ValidTolerance = GetFitTolerances(SEDim.Value * 1000, this._Class, _SEClassesFile, out upperTol, out lowerTol);
                        break;

                    default:
                        this._IsToleranced = true;
                        this._ValidTolerance = GetDimTolerances(SEDim, _SEClassesFile, ProcessUnitTolerances, out nominal, out tolClass, out upperTol, out lowerTol);
                        // "--" marks a plain tolerance without class.
                        this._HasTolerance = this._ValidTolerance && (tolClass == "--");
                        this._Class = (tolClass == "--") ? "" : (tolClass ?? "");
                        break;
                }
                if (this._ValidTolerance)
                {
                    this._UpperTol = upperTol;
                    this._LowerTol = lowerTol;
                }
            }
            catch
            {
                this._ValidTolerance = false;
            }
        }

        /// <summary>
        /// Upper and lower deviation of a class for the size DimValue (mm) from the fits table.
        /// </summary>
        private static bool GetFitTolerances(double DimValue, string TolClass, string ClassesFile, out double UpperTol, out double LowerTol)
        {
            string TolHi, TolLo;
            SEClassFits sefits = new SEClassFits();
            sefits.FitsFileName = ClassesFile;
            sefits.GetFitTolerance(DimValue, TolClass, out TolHi, out TolLo);
            if (TolHi == null)
                TolHi = "-";
            if (TolLo == null)
                TolLo = "-";
            return !ParseTolerances(TolHi, TolLo, out UpperTol, out LowerTol);
        }

        /// <summary>
        /// Reads the nominal and deviations either from the fits table, for class dimensions, or
        /// from the dimension's own tolerance text. Returns true when both deviations parsed.
        /// With UnitTolerances, a unit tolerance is read like a tolerance.
        /// </summary>
        public static bool GetDimTolerances(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, string ClassesFile, bool UnitTolerances, out double ReturnValue, out string TolClass, out double UpperTol, out double LowerTol)
        {
            #region Variablendeklaration
            bool useStandardFit = false, InCorrect = false;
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
            useStandardFit = SEDim.UseStandardLimitAndFitTolerance;
            if (useStandardFit)
            {
                if (SEDim.DisplayType == DimDispTypeConstants.igLimits || SEDim.DisplayType == DimDispTypeConstants.igTolerance
                    || SEDim.DisplayType == DimDispTypeConstants.igClassAndLimits || SEDim.DisplayType == DimDispTypeConstants.igClassAndTolerance 
                    || SEDim.DisplayType == DimDispTypeConstants.igClassfit)
                {
                    TolClass = SEDim.PrimaryToleranceSymbol;

                    sefits = new SEClassFits();
                    sefits.FitsFileName = ClassesFile;
                    InCorrect = !sefits.GetFitTolerance(plusiso, TolClass, out TolHi, out TolLo);
                    sefits = null; // GC
                }
            }
            else  // maßoleranzen
            {
                if (SEDim.DisplayType == DimDispTypeConstants.igTolerance
                    || (UnitTolerances && SEDim.DisplayType == DimDispTypeConstants.igUnitTolerance))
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
                    sefits.FitsFileName = ClassesFile;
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
                if (useStandardFit || (!useStandardFit && SEDim.DisplayType == DimDispTypeConstants.igClassAndTolerance))
                {
                    TolClass = SEDim.PrimaryToleranceSymbol;
                    if (useStandardFit && (SEDim.DisplayType == DimDispTypeConstants.igClassAndTolerance || SEDim.DisplayType == DimDispTypeConstants.igClassAndLimits))
                    {
                        // When the value read is more than half the nominal, it is taken to be an
                        // absolute limit rather than a deviation, so the nominal is subtracted.
                        // With a nominal of 20, an upper value of 20.021 gives 0.021. Deviations
                        // from the fits table stay as they are.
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
                    else
                    {
                        UpperTol = TolHiVal;
                        LowerTol = TolLoVal;
                    }
                }
                else
                {
                    // "--" marks a plain tolerance with no class. GetDimTolStrings (CamMod) and
                    // SEDimTolInfo turn it into an empty class string.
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

        /// <summary>
        /// A deviation with its sign: "+0.021", "-0.007"; zero without sign. "?" when the
        /// tolerance of a toleranced dimension could not be read, "" for a dimension without one.
        /// </summary>
        private string FormatTolerance(double Tolerance)
        {
            if (!this._IsToleranced) return "";
            if (!this._ValidTolerance) return "?";
            if (Tolerance > 0)
                return "+" + this.FormatValue(Tolerance, ToleranceDecimals, ShowTrailingZeros);
            return this.FormatValue(Tolerance, ToleranceDecimals, ShowTrailingZeros);
        }

        /// <summary>A limit (value plus deviation) or, as for the deviations, "?" or "".</summary>
        private string FormatLimit(double Tolerance)
        {
            if (!this._IsToleranced) return "";
            if (!this._ValidTolerance) return "?";
            return this.FormatValue(Math.Round(this.Value + Tolerance, 8), LimitDecimals, ShowTrailingZeros);
        }

        /// <summary>
        /// The fits table (tab-separated, see SEClassFits). Shared by every instance: set it
        /// before creating the objects.
        /// </summary>
        public static string SEClassesFile
        {
            get
            {
                return _SEClassesFile;
            }
            set
            {
                _SEClassesFile = value;
            }
        }

        /// <summary>Read dimensions shown as unit tolerance like tolerance dimensions. Shared.</summary>
        public static bool ProcessUnitTolerances { get; set; }

        public static int ToleranceDecimals
        {
            get
            {
                return _ToleranceDecimals;
            }
            set
            {
                _ToleranceDecimals = value;
            }
        }

        public static int LimitDecimals
        {
            get
            {
                return _LimitDecimals;
            }
            set
            {
                _LimitDecimals = value;
            }
        }

        /// <summary>The fit class (e.g. "H7"); "" without one.</summary>
        public string Class
        {
            get
            {
                return this._Class;
            }
        }

        public bool HasClass
        {
            get
            {
                return this._Class != "";
            }
        }

        /// <summary>A plain tolerance (no class) was read.</summary>
        public bool HasTolerance
        {
            get
            {
                return this._HasTolerance;
            }
        }

        public bool HasHoleShaftClass
        {
            get
            {
                return this._HasHoleShaftClass;
            }
        }

        /// <summary>Both deviations were read.</summary>
        public bool ValidTolerance
        {
            get
            {
                return this._ValidTolerance;
            }
        }

        /// <summary>Upper deviation in mm (degrees for angular dimensions).</summary>
        public double UpperTolerance
        {
            get
            {
                return this._UpperTol;
            }
        }

        /// <summary>Lower deviation in mm (degrees for angular dimensions).</summary>
        public double LowerTolerance
        {
            get
            {
                return this._LowerTol;
            }
        }

        public string UpperTolString
        {
            get
            {
                return this.FormatTolerance(this._UpperTol);
            }
        }

        public string LowerTolString
        {
            get
            {
                return this.FormatTolerance(this._LowerTol);
            }
        }

        public string UpperLimitString
        {
            get
            {
                return this.FormatLimit(this._UpperTol);
            }
        }

        public string LowerLimitString
        {
            get
            {
                return this.FormatLimit(this._LowerTol);
            }
        }
    }
}
