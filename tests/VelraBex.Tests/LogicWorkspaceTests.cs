using System.Linq;
using DataModel.Logic;
using DataModel.Matrix;
using VelraBex.DomainModel.Logic;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.ConcreteLogicGates;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.Infrastructure.Enums.Logic;
using Xunit;

namespace VelraBex.Tests
{
    public class LogicWorkspaceTests
    {
        public LogicWorkspaceTests()
        {
            TestSetup.RegisterContainer();
        }

        private static Input DeviceSignal(string name, int number) =>
            new Input(new Signal(Signal.SignalType.Output) { DbName = name, SignalNro = number });

        [Fact]
        public void BuildEditUndoAndValidate()
        {
            var script = new LogicScript(8, 4, 8);
            var workspace = new LogicWorkspace(script);
            Assert.False(workspace.BuildWorkspaceFailed);

            var input = DeviceSignal("DI1", 0);
            workspace.Add(input);
            Assert.True(workspace.AddLogicGate(input));
            var gate = workspace.LogicGates.Single();
            Assert.True(workspace.AddLogicOutput(gate));
            var logicOutput = workspace.LogicOutputs.Single();

            Assert.Contains(CompilationError.UnmappedElements, workspace.Validate().Errors);

            logicOutput.ChangeSignal(script.LogicOutputs[0]);
            workspace.RefreshLogicBlocks();
            Assert.True(workspace.Validate().IsValid);
            Assert.Equal(LogicGateType.And, script.LogicBlocks.Single().FunctionBlocks.Single().Type);

            workspace.Undo();
            Assert.False(logicOutput.IsMapped);
            workspace.Redo();
            Assert.True(logicOutput.IsMapped);

            workspace.Undo();
            workspace.Undo();
            Assert.Empty(workspace.LogicOutputs);
            Assert.Single(workspace.LogicGates);
        }

        [Fact]
        public void WorkspaceIsBuiltFromTheScript()
        {
            var script = new LogicScript(8, 4, 8);
            var first = new LogicWorkspace(script);
            var input = DeviceSignal("DI1", 0);
            first.Add(input);
            first.AddLogicGate(input);
            first.RefreshLogicBlocks();

            var rebuilt = new LogicWorkspace(script);

            Assert.False(rebuilt.BuildWorkspaceFailed);
            Assert.Single(rebuilt.LogicGates);
            Assert.Equal("DI1", rebuilt.Inputs.Single().Signal.DbName);
        }

        [Fact]
        public void ResetInputsStayResetWhenAnRsGateBecomesRsdl()
        {
            var workspace = new LogicWorkspace(new LogicScript(8, 4, 8));
            var set = DeviceSignal("DI1", 0);
            // Not yet mapped to a device signal, as a newly placed input is.
            var reset = new Input();
            workspace.Add(set);
            workspace.Add(reset);
            workspace.AddLogicGate(set);
            var rs = (RsLogicGate)workspace.TransformTo<RsLogicGate>(workspace.LogicGates.Single());
            rs.ConnectResetInput(reset);

            var rsdl = (RsdlLogicGate)workspace.TransformTo<RsdlLogicGate>(rs);

            Assert.Equal(rsdl.InputTypes["Set"], rsdl.GetConnectionIndex(set));
            Assert.Equal(rsdl.InputTypes["Reset"], rsdl.GetConnectionIndex(reset));
            Assert.Empty(rsdl.DInputs);
        }

        [Fact]
        public void OutputIsAddedBesideAnUnmappedOutput()
        {
            var script = new LogicScript(8, 4, 8);
            var workspace = new LogicWorkspace(script);
            var input = DeviceSignal("DI1", 0);
            workspace.Add(input);
            workspace.AddLogicGate(input);
            workspace.AddLogicOutput(workspace.LogicGates.Single());
            var logicOutput = workspace.LogicOutputs.Single();
            Assert.True(workspace.AddOutput(logicOutput));

            Assert.True(workspace.AddOutput(logicOutput, new Signal(Signal.SignalType.Output) { DbName = "DO1", SignalNro = 0 }));

            Assert.Equal(2, logicOutput.ConnectedOutputs.Count);
            Assert.Contains(logicOutput.ConnectedOutputs, o => o.Signal?.DbName == "DO1");
        }
    }
}
