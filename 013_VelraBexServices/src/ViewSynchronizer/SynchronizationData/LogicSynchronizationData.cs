/*
 * Holds one logic synchronization entry: a logic output name, an output name and the value state
 * to apply between them. It is built either directly or from a synchronized matrix parameter.
 */
using System;


using VelraBex.DomainModel.Logic;
using VelraBex.Infrastructure.Domain;
using VelraBex.Infrastructure.Enums.Comparison;
using VelraBex.Services.Domain.Synchronization;

namespace VelraBex.Services.ViewSynchronizer.SynchronizationData
{
    public class LogicSynchronizationData : ISynchronizationData
    {
        /// <summary>
        /// LogicOutputName is taken from the parameter's InputSignalName, and OutputName from its
        /// OutputSignalName.
        /// </summary>
        public LogicSynchronizationData(SynchronizedMatrixParameter matrixParameter)
        {
            LogicOutputName = matrixParameter.InputSignalName;
            OutputName = matrixParameter.OutputSignalName;

            // None maps to RemoveWire, and Value1 to Value3 map one to one. Any other connection
            // type throws ArgumentOutOfRangeException, so no object is created with an unmapped
            // state.
            switch (matrixParameter.ConnectionType)
            {
                case MatrixConnectionType.None:
                    State = ValueState.RemoveWire;
                    break;
                case MatrixConnectionType.Value1:
                    State = ValueState.Value1;
                    break;
                case MatrixConnectionType.Value2:
                    State = ValueState.Value2;
                    break;
                case MatrixConnectionType.Value3:
                    State = ValueState.Value3;
                    break;
                default:
                    throw new ArgumentOutOfRangeException();
            }
        }

        public LogicSynchronizationData(string logicOutputName, string outputName, ValueState state)
        {
            LogicOutputName = logicOutputName;
            OutputName = outputName;
            State = state;
        }

        public string LogicOutputName { get; }
        public string OutputName { get; }
        public ValueState State { get; }
    }
}
