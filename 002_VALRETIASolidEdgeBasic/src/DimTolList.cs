namespace VALRETIA.SolidEdge.Basic
{
    using System.Collections.Generic;

    /// <summary>
    /// The toleranced dimensions of a sheet, kept in ascending order of their value (in mm or
    /// degrees); dimensions of the same value keep the order in which they were added.
    /// </summary>
    public class DimTolList
    {
        /// <summary>Orders by value; of equal values the entry already in the list (x) counts as the
        /// smaller one, so equal keys can be added and go after it.</summary>
        private class ValueComparer : IComparer<double>
        {
            public int Compare(double x, double y)
            {
                int result = x.CompareTo(y);
                return result == 0 ? -1 : result;
            }
        }

        private readonly SortedList<double, SEDimTolInfo> m_TolList = new SortedList<double, SEDimTolInfo>(new ValueComparer());

        public SortedList<double, SEDimTolInfo> TolList { get { return m_TolList; } }

        public void Add(SEDimTolInfo DimInfo)
        {
            m_TolList.Add(DimInfo.Value, DimInfo);
        }
    }
}
