using System.Collections.Generic;
using System.Linq;
using DataModel.G5;
using DataModel.G5.Matrix;
using RelayCom.VepsetStack;
using VelraBex.Infrastructure.Enums;

namespace RelayCom.VS4Codecs
{
    /// <summary>
    /// Decodes matrix views. A matrix item's children are its rows; each row is a parameter whose
    /// values are bit masks over the columns (the matrix item's range options): per set, one
    /// value for the plain and one for the latched connections.
    /// </summary>
    public static class LowMatrixCodec
    {
        public static readonly int[] UNLATCHED_VALUE_INDEX = { 0, 2, 4 };

        public static readonly int[] LATCHED_VALUE_INDEX = { 1, 3, 5 };

        /// <summary>
        /// The matrix of matrixItem; endIndex is the index of its last row item.
        /// </summary>
        public static LowMatrix ParseMatrix(VepsetStack.IParameterDB parameterDb, DBItem matrixItem, int startIndex, out int endIndex, bool attachBinders = true)
        {
            var matrix = matrixItem.Parameter.VepsetFlag == ParameterFlag.BlockMatrixElement ? new BlockMatrix() : new LowMatrix();
            matrix.Type = matrixItem.Parameter.VepsetFlag == ParameterFlag.BlockMatrixElement ? MatrixType.Block : MatrixType.Output;
            // The columns are named by the matrix item's range options; each is the output item
            // of that name (a bare parameter when the database has no such item).
            var columns = matrixItem.RangeOptions ?? new string[0];
            foreach (var column in columns)
            {
                var columnItem = parameterDb?.FindDBItem(column)?.Parameter ?? new Parameter(column);
                matrix.ColumnItems.Add(columnItem);
                matrix.ColumnNames.Add(columnItem.TranslatedDescription ?? column);
            }

            endIndex = startIndex;
            for (int r = startIndex; r < matrixItem.GetChildCount(); r++)
            {
                var row = matrixItem.GetChild(r);
                if (row.IsLiteral)
                {
                    continue;
                }

                matrix.RowItems.Add(row.Parameter);
                matrix.RowNames.Add(row.Parameter.TranslatedDescription ?? row.ItemName);
                var cells = new List<ValueBinder>();
                for (int c = 0; c < columns.Length; c++)
                {
                    cells.Add(new ValueBinder(row.Parameter, UNLATCHED_VALUE_INDEX[0])
                    {
                        UnlatchedBinder = new BitValueBinder(row.Parameter, UNLATCHED_VALUE_INDEX[0], c),
                        LatchedBinder = row.Parameter.Length > LATCHED_VALUE_INDEX[0] ? new BitValueBinder(row.Parameter, LATCHED_VALUE_INDEX[0], c) : null
                    });
                }

                matrix.Rows.Add(cells);
                endIndex = r;
            }

            matrix.CheckIfMatrixWritable();
            return matrix;
        }

        /// <summary>
        /// Writes the block matrix connections (row, column) back into the rows' bit masks; with
        /// toFile the values become the device values too.
        /// </summary>
        public static void EncodeBlockMatrix(BlockMatrix matrix, DataModel.Device device, bool toFile)
        {
            for (int r = 0; r < matrix.RowItems.Count; r++)
            {
                int mask = matrix.Connections.Where(c => c.Item1 == r).Aggregate(0, (m, c) => m | (1 << c.Item2));
                var row = matrix.RowItems[r];
                row.SetUserValue(UNLATCHED_VALUE_INDEX[0], mask.ToString());
                if (toFile)
                {
                    row.SetDeviceValue(UNLATCHED_VALUE_INDEX[0], mask.ToString());
                }
            }
        }
    }
}
