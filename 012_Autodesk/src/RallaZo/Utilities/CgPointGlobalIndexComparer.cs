using SymeZo.LandXML;
using System;
using System.Collections.Generic;

namespace RallaZo.Utilities
{
    /// <summary>
    /// This class helps sort a list of points by their global index
    /// </summary>
    internal class CgPointGlobalIndexComparer : IComparer<CgPoint>
    {
        /// <summary>
        /// Compares two point instances
        /// </summary>
        public int Compare(CgPoint x, CgPoint y)
        {
            return x.GlobalIndex.CompareTo(y.GlobalIndex);
        }
    }
}
