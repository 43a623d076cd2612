/*
 * Looks up the upper and lower deviation of a fit class for a nominal size in a tab-separated
 * table. The header row names the classes, and the first column holds size intervals written
 * "low~high". Each interval takes two rows: the upper deviations, then the lower ones. Each call
 * opens a new reader on FitsFileName, finds the column and row pair, reads both cells as strings
 * and disposes the reader; on any failure both are "E" and false is returned.
 */
using System;
using System.IO;

namespace VALRETIA.SolidEdge.Basic
{
    /// <summary>
    /// Reads the upper and lower deviation of a fit class from the fits table (for SEDimTolInfo).
    /// </summary>
    public class SEClassFits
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

            // FitsFileName must be set first; with headers on, row 0 is the first row after the
            // header line.
            _csv = new LumenWorks.Framework.IO.Csv.CsvReader(new StreamReader(this.FitsFileName), true, '\t', '\u0014', '\u0014', '\\', LumenWorks.Framework.IO.Csv.ValueTrimmingOptions.None);

            // Exact match on header text; -1 for an unknown class, so the cell read below throws
            // and gives "E".
            ClassIdx = GetColIndexOfKey(_csv, DimClass);
            RowIdx = GetRowIndexOfKey(_csv, DimValue);

            if (RowIdx >= 0)
            {
                try
                {
                    UpperTol = _csv[RowIdx, ClassIdx];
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
            try
            {
                // Walks the first column two rows at a time. For rows "10~18" and "18~30" and key
                // 20, row 0 gives 1 and row 2 gives 0, so rows 2 and 3 are read. A key at or below
                // the first low end gives -1; running past the last row throws and gives -1.
                result = IsInInterval(Table[i, 0], Key);
                if (result == -1)
                    return -1;
                else if (result == 0)
                    return i;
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
        /// The lower bound is exclusive and the upper inclusive, so 18 lies in "10~18", not in
        /// "18~30".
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
        /// Parsing uses the current culture. Without exactly one '~', or if parsing fails, both
        /// bounds are -1, so a positive value counts as above the interval and the walk moves on.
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
