using System;

namespace RallaZo
{
  /// <summary>
  /// Helper class used to generate temporary unique values for LandxmlElements when they're loaded.
  /// </summary>
  internal static class GlobalIndexManager
  {
    /// <summary>
    /// Resets the global index.
    /// </summary>
    public static void ResetIndex()
    {
      System.Threading.Interlocked.Exchange(ref _CurrentIndex, -1);
    }

    /// <summary>
    /// Gets the next index.
    /// </summary>
    /// <returns></returns>
    public static int GetNextIndex()
    {
      return System.Threading.Interlocked.Increment(ref _CurrentIndex);
      
    }

    private static Int32 _CurrentIndex = -1; 

  }
}
