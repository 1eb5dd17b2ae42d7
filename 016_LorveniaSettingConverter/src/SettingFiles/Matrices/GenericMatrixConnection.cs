/*
 * Immutable record of one matrix connection: the input and output items it joins, the connection
 * type and its associated Setting, all fixed at construction.
 */
using Lorvenia.SettingConverter.Interface;

namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public class GenericMatrixConnection
    {
        public GenericMatrixItem Input { get; }

        public GenericMatrixItem Output { get; }

        public MatrixConnectionType Type { get; }

        public Setting Setting { get; }

        public GenericMatrixConnection(GenericMatrixItem input, GenericMatrixItem output, MatrixConnectionType type, Setting setting)
        {
            this.Input = input;
            this.Output = output;
            this.Type = type;
            this.Setting = setting;
        }
    }
}
