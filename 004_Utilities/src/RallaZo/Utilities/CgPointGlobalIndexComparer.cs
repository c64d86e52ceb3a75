/*
 * Orders CgPoint values by ascending GlobalIndex, for sorting or searching collections that take
 * an IComparer<CgPoint>.
 */
using System.Collections.Generic;
using SymeZo.LandXML;

namespace RallaZo.Utilities
{
    internal class CgPointGlobalIndexComparer : IComparer<CgPoint>
    {
        #region IComparer<CgPoint> Members

        public int Compare(CgPoint x, CgPoint y)
        {
            return x.GlobalIndex.CompareTo(y.GlobalIndex);
        }

        #endregion IComparer<CgPoint> Members
    }
}
