/*
 * Holds one curve point: X and Y coordinates plus a string tag, which GenerateCurve sets to the
 * point's generation index. Points sort by X. When X values are equal, both tags are parsed as
 * integers and compared, so points at a shared range boundary keep the order they were generated
 * in.
 */
using System;

namespace Studio.Tools.CCT.Data
{
    #region CurvePoint

    /// <summary>
    /// A curve point with X and Y coordinates and an index tag.
    /// </summary>
    public class CurvePoint : IComparable<CurvePoint>
    {
        #region Ctors
        public CurvePoint(double x, double y, string tag)
        {
            X = x;
            Y = y;
            Tag = tag;
        }

        public CurvePoint(double x, double y, int tag)
            : this(x, y, tag.ToString())
        {
        }
        #endregion

        #region Members

        private double mX;
        public double X
        {
            get { return mX; }
            set { mX = value; }
        }

        private double mY;
        public double Y
        {
            get { return mY; }
            set { mY = value; }
        }

        private string mTag;
        public string Tag
        {
            get { return mTag; }
            set { mTag = value; }
        }
        #endregion        

        #region public int CompareTo(CurvePoint Cp)
        /// <summary>
        /// Only reaches the tag comparison on an exact X tie, and that comparison throws when
        /// either tag is not an integer.
        /// </summary>
        public int CompareTo(CurvePoint Cp)
        {
            if (this.X < Cp.X)
                return -1;
            else if (this.X == Cp.X)
                return CompareIndexTo(Cp.Tag);
            else
                return 1;

        }
        #endregion

        #region private int CompareIndexTo(string indexAsString)
        /// <summary>
        /// Compares numerically rather than as text, so tags "3" and "12" give -1, where string
        /// ordering would put "12" first. A failed conversion is rethrown with both tags in the
        /// message.
        /// </summary>
        private int CompareIndexTo(string indexAsString)
        {
            int thisIdx = 0;
            int thatIdx = 0;
            try
            {
                thisIdx = Convert.ToInt32(this.Tag);
                thatIdx = Convert.ToInt32(indexAsString);
            }
            catch (Exception)
            {
                throw new Exception(string.Format("Invalid this or Cp object index format. Conversion failed.\nthis.Tag = '{0}'\nCp.Tag = '{1}'", this.Tag, indexAsString));
            }

            if (thisIdx < thatIdx)
                return -1;

            else if (thisIdx > thatIdx)
                return 1;

            return 0;
        }
        #endregion
    }
    #endregion

}
