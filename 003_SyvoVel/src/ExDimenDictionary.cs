/*
 * Reads the dimension variables of a Solid Edge part into a dictionary keyed by dimension name,
 * and offers two static helpers that convert lengths between text and double through the
 * document's UnitsOfMeasure. Before ReadPartDims runs, the caller sets the decimal counts and
 * ProcessOption. These values are copied into static settings on the VALRETIA
 * SEDimInfo/SEDimTolInfo classes, and SECompDimTolInfo then reads them during construction.
 * SECompDimTolInfo adds each dimension's status and type to the base tolerance info and gives a
 * one-line text form.
 */
using System;
using System.Collections.Generic;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;

namespace SyvoVel
{
    internal class DimDictionary : Dictionary<string,SECompDimTolInfo>
    {
        /// <summary>
        /// Backing field for ProcessOption; its value is only ever 0, 1 or 2.
        /// </summary>
        private int _ProcessOption;

        /// <summary>
        /// Copied into the static SEDimInfo/SEDimTolInfo settings on every dimension, so they must
        /// be set before ReadPartDims is called.
        /// </summary>
        internal int DecimalsValue { get; set; }
        internal int DecimalsTolerance { get; set; }
        internal int DecimalsLimit { get; set; }
        internal bool ShowValueUnits { get; set; }
        /// <summary>
        /// Picks which variables ReadPartDims queries: 1 asks only for dimension variables, 2 also
        /// for relationship variables. Any value outside 0 to 2 is stored as 0, e.g. 3 or -1 both
        /// become 0.
        /// </summary>
        internal int ProcessOption
        {
            get { return _ProcessOption; }
            set 
            {
                if (value > 2 || value < 0) { _ProcessOption = 0; }
                else { _ProcessOption = value;}
            }
        }

        /// <summary>
        /// Appends one entry per dimension in the part. Any exception is swallowed, both per item
        /// and for the whole read, so failures leave the dictionary with only the entries added so
        /// far. At the end the lists and the caller's PartDoc are passed to ToolBase.ReleaseCOM.
        /// </summary>
        internal void ReadPartDims(PartDocument PartDoc)
        {
            Variables SeVars = null;
            VariableList SeVarList = null;
            string SEClassesFile = "";
            try
            {
            SECompDimTolInfo DimInfo;
            try
            {
                // If reading the system classes parameter fails, the error is ignored and
                // SEClassesFile stays an empty string.
                object Value = null;

                PartDoc.Application.GetGlobalParameter(ApplicationGlobalConstants.seGlobalStringSystemClasses, ref Value);
                SEClassesFile = Value.ToString();
            }
            catch { }

            SeVars = (Variables)PartDoc.Variables;
            // Only options 1 and 2 run a query; for 0, SeVarList stays null.
            switch (_ProcessOption)
            {
                case 1:
                    SeVarList = SeVars.Query("*", null, SolidEdgeConstants_VALRETIA.VariableVarType.seOnlyDimensionVariables, false);
                    break;
                case 2:
                    SeVarList = SeVars.Query("*", null, SolidEdgeConstants_VALRETIA.VariableVarType.seDimensionAndRelationshipVariables, false);
                    break;
                default:
                    break;
            }
            if (SeVarList.Count > 0)
            {
                Dimension SeDim;
                // The COM variable list is indexed from 1, so the loop runs from 1 up to and
                // including Count.
                for (int i = 1; i <= SeVarList.Count; i++)
                {
                    try
                    {
                        // Relationship variables returned under option 2 are not Dimension
                        // objects; the as-cast yields null for them, so they are skipped.
                        SeDim = SeVarList.Item(i) as Dimension;
                        if (SeDim != null)
                        {
                            SeDim = (Dimension)SeVarList.Item(i);

                            // These are static settings shared by every SEDimTolInfo, so they are
                            // set right before each construction, and the new object reads them.
                            VALRETIA.SolidEdge.Basic.SEDimTolInfo.SEClassesFile = SEClassesFile;
                            VALRETIA.SolidEdge.Basic.SEDimTolInfo.ProcessUnitTolerances = true;
                            VALRETIA.SolidEdge.Basic.SEDimInfo.ValueDecimals = DecimalsValue;
                            VALRETIA.SolidEdge.Basic.SEDimTolInfo.ToleranceDecimals = DecimalsTolerance;
                            VALRETIA.SolidEdge.Basic.SEDimTolInfo.LimitDecimals = DecimalsLimit;
                            VALRETIA.SolidEdge.Basic.SEDimInfo.ShowTrailingZeros = true;
                            DimInfo = new SECompDimTolInfo(SeDim, true);
                            // Dictionary.Add throws on a repeated name; the per-item catch
                            // swallows it, so a later dimension with the same name is dropped and
                            // the first one is kept.
                            this.Add(DimInfo.Name, DimInfo);

                            ToolBase.ReleaseCOM(SeDim);
                        }
                    }
                    catch { }
                }
            }
            }
            catch (Exception){ }
            ToolBase.ReleaseCOM(SeVarList);
            ToolBase.ReleaseCOM(SeVars);
            ToolBase.ReleaseCOM(PartDoc);
        }

        /// <summary>
        /// Parses a length text with the document's units into a double, using the distance unit
        /// type.
        /// </summary>
        internal static double ConvertLengthToDouble(UnitsOfMeasure UOM, string ValueString)
        {
            short Type = (short)SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance;
            double value = (double)UOM.ParseUnit(Type, ValueString);
            return value;
        }

        /// <summary>
        /// Formats a non-negative length with DecimalLength fractional digits; a count outside 0 to
        /// 7 falls back to two. Negative values return an empty string without formatting.
        /// </summary>
        public static string ConvertDoubleToLength(UnitsOfMeasure UOM, double Value,
            int DecimalLength, bool ShowUnits)
        {
            string Length = String.Empty;
            short Type = (short)SolidEdgeConstants_VALRETIA.UnitTypeConstants.igUnitDistance;
            object Prec = null;
            if (Value >= 0)
            {
                switch (DecimalLength)
                {
                    case 0: { Prec = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igMaximumZeroFractionalDigits; break; }
                    case 1: { Prec = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igMaximumOneFractionalDigits; break; }
                    case 2: { Prec = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igMaximumTwoFractionalDigits; break; }
                    case 3: { Prec = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igMaximumThreeFractionalDigits; break; }
                    case 4: { Prec = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igMaximumFourFractionalDigits; break; }
                    case 5: { Prec = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igMaximumFiveFractionalDigits; break; }
                    case 6: { Prec = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igMaximumSixFractionalDigits; break; }
                    case 7: { Prec = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igMaximumSevenFractionalDigits; break; }
                    default: { Prec = SolidEdgeConstants_VALRETIA.DistancePrecisionConstants.igMaximumTwoFractionalDigits; break; }
                }
                Length = UOM.FormatUnit(Type, Value, Prec).ToString();                
                // With ShowUnits off, everything from the last space onward is cut, e.g. "12.50
                // mm" becomes "12.50". Text whose only space is at position 0, or that has no
                // space, is kept whole.
                if (!ShowUnits)
                {
                    int Pos = Length.LastIndexOf(" ");
                    if (Pos > 0)
                    {
                        Length = Length.Substring(0, Pos);
                    }
                }

                return Length;
            }
            return "";
        }
    }

    /// <summary>
    /// Adds the dimension's status and type, which are read once from the COM object during
    /// construction, so later changes to the dimension are not seen.
    /// </summary>
    internal class SECompDimTolInfo : VALRETIA.SolidEdge.Basic.SEDimTolInfo
    {
        private DimStatusConstants _DimStatus;
        private DimTypeConstants _DimType;
        internal SECompDimTolInfo(SolidEdgeFrameworkSupport_VALRETIA.Dimension SEDim, bool DoGetDisplayValue)
            : base(SEDim, DoGetDisplayValue)
        {
            // The base constructor is given SEDim even when it is null; in that case status and
            // type keep their enum defaults.
            if (SEDim != null)
            {
                _DimStatus = SEDim.StatusOfDimension;
                _DimType = SEDim.DimensionType;
                
            }
        }

        internal DimStatusConstants DimStatus
        {
            get
            {
                return _DimStatus;
            }
        }
        internal DimTypeConstants DimType
        {
            get
            {
                return _DimType;
            }
        }

        /// <summary>
        /// Gives text of the form "Name = Value(Upper,Lower)" built from the base class strings.
        /// </summary>
        public override string ToString()
        {
            return this.Name + " = " + this.DimValueString + "(" + this.UpperTolString + "," + this.LowerTolString + ")";
        }
    }
}
