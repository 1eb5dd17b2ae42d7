/*
 * Matrix parameter that can sit in a group, holding input and output signals and the connections
 * between them.
 */
using System.Collections.Generic;

namespace VelraBex.Services.Domain.Comparison
{
    public class MatrixModel: IParameterModel
    {
        public MatrixModel(bool currentSideWritable)
        {
            // The constructor flag only sets LeftOrRightEditable, and all three lists start empty.
            this.LeftOrRightEditable = currentSideWritable;
            this.Connections = new List<MatrixConnectionModel>();
            this.Inputs = new List<MatrixSignalModel>();
            this.Outputs = new List<MatrixSignalModel>();
        }
     
        public IList<MatrixSignalModel> Inputs { get; set; }
        public IList<MatrixSignalModel> Outputs { get; set; } 
        public string Name { get; set; }
        public IList<MatrixConnectionModel> Connections { get; set; }
        public bool LeftOrRightEditable { get; set; }
    }
}
