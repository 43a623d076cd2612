/*
 * Collects a snapshot of one CAD dimension object for later reading. A constructor copies its
 * names, status flags and numeric value into fields once, and can also read the dimension's
 * displayed text through its display data. The numeric value is stored scaled: angles in degrees,
 * other values multiplied by 1000. Two static settings control how DimValueString formats that
 * stored value, and they are read again each time the property is used. COM objects obtained while
 * reading display text are released before the method returns.
 */
namespace VALRETIA.SolidEdge.Basic
{
    using System;
    using System.Runtime.InteropServices;
    using System.Text;

    public class SEDimInfo
    {
        /// <summary>
        /// Shared by every instance; DimValueString reads it on each call, so changing it changes
        /// the text of instances that already exist.
        /// </summary>
        private static int _ValueDecimals = 2;
        private string _Name;
        private string _DisplayName;
        private string _SystemName;
        private string _VarTableName;
        private double _Value;
        /// <summary>
        /// Starts as an empty string, so DimValueDisplayed is "" rather than null when the display
        /// text was never read.
        /// </summary>
        private string _ValueDisplayed = "";
        /// <summary>
        /// Stays false unless the two-argument constructor was asked to read display text and that
        /// read succeeded.
        /// </summary>
        private bool _ValidDisplayedValue;
        private bool _IsDimAngular;
        private bool _IsDriving;
        private bool _DimError;

        /// <summary>
        /// A null dimension leaves every field at its default: null names, zero value and false
        /// flags.
        /// </summary>
        public SEDimInfo(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim)
        {
            if (SEDim != null)
            {
                this.GetBaseValues(SEDim);
            }
        }

        /// <summary>
        /// The base values are read before the display text; the display read's success flag goes
        /// to _ValidDisplayedValue and the text goes straight into _ValueDisplayed.
        /// </summary>
        public SEDimInfo(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, bool DoGetDisplayValue)
        {
            if (SEDim != null)
            {
                this.GetBaseValues(SEDim);
                if (DoGetDisplayValue)
                {
                    this._ValidDisplayedValue = this.GetDisplayValue(SEDim, out this._ValueDisplayed);
                }
            }
        }

        /// <summary>
        /// Builds a custom numeric format with DecimalPlaces placeholders: for 12.5 and 2 places,
        /// ShowZeros gives "{0:0.00}" and "12.50", otherwise "{0:0.##}" and "12.5". Insert throws
        /// for a negative count, so DecimalPlaces must not be negative. string.Format uses the
        /// current culture, so the decimal separator follows it.
        /// </summary>
        protected string FormatValue(double Value, int DecimalPlaces, bool ShowZeros)
        {
            string valueFormat;
            StringBuilder formatBuilder = new StringBuilder("");

            if (ShowZeros)
            {
                formatBuilder.Insert(0, "0", DecimalPlaces);
                valueFormat = "{0:0." + formatBuilder.ToString() + "}";
            }
            else
            {
                formatBuilder.Insert(0, "#", DecimalPlaces);
                valueFormat = "{0:0." + formatBuilder.ToString() + "}";
            }
            return string.Format(valueFormat, Value);
        }

        /// <summary>
        /// Any exception is swallowed, so the fields assigned before the failing call keep their
        /// values and the later ones stay at their defaults.
        /// </summary>
        private void GetBaseValues(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim)
        {
            try
            {
                this._Name = SEDim.get_Name(Type.Missing);
                this._DisplayName = SEDim.DisplayName;
                this._SystemName = SEDim.SystemName;
                this._VarTableName = SEDim.VariableTableName;
                this._IsDimAngular = this.GetAngularFlag(SEDim);
                // StatusOfDimension is read again for each comparison here and on the next line,
                // rather than once.
                this._IsDriving = SEDim.StatusOfDimension == SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimStatusDriving;
                // The error flag is true for exactly three statuses: missing target, refused and
                // Euclid error; other statuses leave it false.
                this._DimError = (((SEDim.StatusOfDimension == SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimStatusMissingTarget) || (SEDim.StatusOfDimension == SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimStatusRefused)) || (SEDim.StatusOfDimension == SolidEdgeFrameworkSupport_VALRETIA.DimStatusConstants.igDimStatusEuclidError));
                // The angular check must come before scaling because it picks the conversion. For
                // an angle of Math.PI / 2 the stored value is 90; for a linear value of 0.0125 it
                // is 12.5.
                if (this._IsDimAngular)
                {
                    this._Value = (180.0 * SEDim.Value) / Math.PI;
                }
                else
                {
                    this._Value = 1000.0 * SEDim.Value;
                }
                // Rounding to 8 decimals removes floating-point noise from the scaling, so
                // 12.500000000000002 becomes 12.5.
                this._Value = System.Math.Round(this._Value, 8);
            }
            catch
            {
            }
        }

        private bool GetAngularFlag(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim)
        {
            // Only igDimAngular counts as angular; every other type, including the ordinate and
            // radial types, is scaled by 1000.
            switch (SEDim.DimensionType)
            {
                case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimAngular:
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Returns true only when the dimension type has a branch that read text. The text is the
        /// first part alone, or both parts joined with "/" when the display type is a fraction.
        /// </summary>
        private bool GetDisplayValue(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, out string DimDisplayValue)
        {
            SolidEdgeFrameworkSupport_VALRETIA.DisplayData DD = null;
            SolidEdgeFrameworkSupport_VALRETIA.DimStyle DimStyle = null;
            string ValPart1 = "";
            string ValPart3 = "";
            bool ret = false;
            bool IsFraction = false;
            // Every position output of GetTextAtIndex goes into these dummies, and all the later
            // outputs share objDummy; only the string is kept.
            double xDummy = 0.0;
            double yDummy = 0.0;
            double zDummy = 0.0;
            double objDummy = 0.0;

            DimDisplayValue = "";
            // This DisplayType read sits outside the try block, so an exception here leaves the
            // method and the calling constructor.
            if (SEDim.DisplayType == SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igNone) return false;

            try
            {
                DD = SEDim.GetDisplayData();
                // When true, each branch also reads the text entry after the first one as the
                // second part of the fraction.
                IsFraction = SEDim.DisplayType == SolidEdgeFrameworkSupport_VALRETIA.DimDispTypeConstants.igFraction;
                switch (SEDim.DimensionType)
                {
                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimDistance:
                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimDistanceInFeet:
                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimRadial:
                        // For these three types the value text starts at entry 0 of the display
                        // data.
                        DD.GetTextAtIndex(0, ref ValPart1, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                        if (IsFraction) DD.GetTextAtIndex(1, ref ValPart3, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                        ret = true;
                        break;

                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimDiametric:
                        DimDisplayValue = "";
                        // A zero value skips the read, so the method returns false with an empty
                        // string.
                        if (SEDim.Value != 0)
                        {
                            DD.GetTextAtIndex(0, ref ValPart1, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            if (IsFraction) DD.GetTextAtIndex(1, ref ValPart3, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            ret = true;
                        }
                        break;

                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimAngular:
                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimOrdinateXAxis:
                        DD.GetTextAtIndex(0, ref ValPart1, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                        if (IsFraction) DD.GetTextAtIndex(1, ref ValPart3, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                        ret = true;
                        break;

                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimTangentArc:
                        // The style decides where the value text starts: entry 0 when
                        // AutoSuppressDiameter is set, entry 1 otherwise. The style object is kept
                        // so it can be released below.
                        DimStyle = SEDim.Style;
                        if (DimStyle.AutoSuppressDiameter)
                        {
                            DD.GetTextAtIndex(0, ref ValPart1, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            if (IsFraction) DD.GetTextAtIndex(1, ref ValPart3, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            ret = true;
                        }
                        else
                        {
                            DD.GetTextAtIndex(1, ref ValPart1, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            if (IsFraction) DD.GetTextAtIndex(2, ref ValPart3, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            ret = true;
                        }
                        break;

                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimOrdinateYAxis:
                        if (SEDim.Value != 0)
                        {
                            DD.GetTextAtIndex(0, ref ValPart1, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            if (IsFraction) DD.GetTextAtIndex(1, ref ValPart3, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            ret = true;
                        }
                        break;

                    // Deleted dimensions, and any type not listed, read nothing and return false
                    // with an empty string.
                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimDeleted:
                        break;

                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimLinearStraight:
                        // For straight linear, round hole, and the non-suppressed tangent arc and
                        // interior cases, the value text starts at entry 1.
                        DD.GetTextAtIndex(1, ref ValPart1, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                        if (IsFraction) DD.GetTextAtIndex(2, ref ValPart3, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                        ret = true;
                        break;

                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimInterior:
                        DimStyle = SEDim.Style;
                        if (DimStyle.AutoSuppressDiameter)
                        {
                            DD.GetTextAtIndex(0, ref ValPart1, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            if (IsFraction) DD.GetTextAtIndex(1, ref ValPart3, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            ret = true;
                        }
                        else
                        {
                            DD.GetTextAtIndex(1, ref ValPart1, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            if (IsFraction) DD.GetTextAtIndex(2, ref ValPart3, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                            ret = true;
                        }
                        break;

                    case SolidEdgeFrameworkSupport_VALRETIA.DimTypeConstants.igDimRoundHole:
                        DD.GetTextAtIndex(1, ref ValPart1, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                        if (IsFraction) DD.GetTextAtIndex(2, ref ValPart3, ref xDummy, ref yDummy, ref zDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy, ref objDummy);
                        ret = true;
                        break;
                    default:
                        break;
                }
                // Both references are released whether or not they were set; ReleaseCOM skips a
                // null, which DimStyle is in every branch except tangent arc and interior.
                ReleaseCOM(DD);
                ReleaseCOM(DimStyle);

                // For example, parts "3" and "4" give "3/4". Without a successful read, ValPart1
                // is still "", so the result is empty.
                if (ret && IsFraction)
                    DimDisplayValue = ValPart1 + "/" + ValPart3;
                else
                    DimDisplayValue = ValPart1;

                return ret;
            }
            catch
            {
                ReleaseCOM(DD);
                ReleaseCOM(DimStyle);
                DimDisplayValue = "";
                return ret;
            }
        }

        /// <summary>
        /// Lowers the runtime callable wrapper's reference count through Marshal.ReleaseComObject;
        /// after this call the object must not be used from this class.
        /// </summary>
        private void ReleaseCOM(object thisObject)
        {
            if (thisObject != null)
                Marshal.ReleaseComObject(thisObject);
        }

        public string Name
        {
            get
            {
                return this._Name;
            }
        }

        public string DisplayName
        {
            get
            {
                return this._DisplayName;
            }
        }

        public string SystemName
        {
            get
            {
                return this._SystemName;
            }
        }

        public string VarTableName
        {
            get
            {
                return this._VarTableName;
            }
        }

        /// <summary>
        /// Degrees for angular dimensions and the raw value times 1000 for all others, rounded to 8
        /// decimals; 0 if reading failed or no dimension was given.
        /// </summary>
        public double Value
        {
            get
            {
                return this._Value;
            }
        }

        /// <summary>
        /// The text read from the display data, not a formatting of Value; it is empty unless
        /// display text was requested and found.
        /// </summary>
        public string DimValueDisplayed
        {
            get
            {
                return this._ValueDisplayed;
            }
        }

        public bool ValidDisplayedValue
        {
            get
            {
                return this._ValidDisplayedValue;
            }
        }

        public bool IsAngular
        {
            get
            {
                return this._IsDimAngular;
            }
        }

        public bool IsDriving
        {
            get
            {
                return this._IsDriving;
            }
        }

        public bool DimError
        {
            get
            {
                return this._DimError;
            }
        }

        public static int ValueDecimals
        {
            get
            {
                return _ValueDecimals;
            }
            set
            {
                _ValueDecimals = value;
            }
        }

        /// <summary>
        /// Defaults to false, so DimValueString drops trailing zeros unless this is set.
        /// </summary>
        public static bool ShowTrailingZeros { get; set; }

        /// <summary>
        /// Formatted on every read from the current static settings: a Value of 25 with 2 decimals
        /// gives "25" by default and "25.00" when ShowTrailingZeros is true.
        /// </summary>
        public string DimValueString
        {
            get
            {
                return this.FormatValue(this._Value, ValueDecimals, ShowTrailingZeros);
            }
        }
    }
}
