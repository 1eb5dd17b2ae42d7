/*
 * Nested enums that choose a matrix search direction and a signal filter.
 */
namespace DataModel.G5.Matrix
{
    public class Enums
    {
        public enum MatrixSearchType { Rows, Columns }
        public enum MatrixSignalType { All, Active, Connected }

        public Enums() { }
    }
}
