using System;
using System.Collections;

namespace Studio.Data.Facade.Connection
{
  /// <summary>
  /// Orders port names by length first, then ordinally, so "COM2" sorts before "COM10" where plain
  /// string order would not.
  /// </summary>
  internal class ComComparer : IComparer
  {
    /// <summary>Compare two port names COM.</summary>
    /// <param name="x">Port name COM.</param>
    /// <param name="y">Port name COM.</param>
    /// <exception cref="ArgumentNullException">Exception throw.</exception>
    public int Compare(object x, object y)
    {
      // Either argument being null throws instead of ordering nulls first or last.
      if (x == null || y == null)
      {
        throw new ArgumentNullException();
      }

      string sRef1 = x.ToString();
      string sRef2 = y.ToString();
      if (sRef1.Length < sRef2.Length)
      {
        return -1;
      }
      if (sRef1.Length > sRef2.Length)
      {
        return 1;
      }
      return sRef1.CompareTo(sRef2);
    }
  }
}
