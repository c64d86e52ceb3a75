/*
 * Orders CgPoint instances by ascending GlobalIndex for any sort that takes an IComparer<CgPoint>.
 * Neither argument may be null.
 */
using System;
using System.Collections.Generic;

using SymeZo.LandXML;

namespace RallaZo.Utilities
{
    class CgPointGlobalIndexComparer : IComparer<CgPoint>
    {
        public int Compare(CgPoint x, CgPoint y)
        {
            return x.GlobalIndex.CompareTo(y.GlobalIndex);
        }
    }
}
