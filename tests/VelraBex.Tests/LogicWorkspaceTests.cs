using System.Linq;
using DataModel.Logic;
using DataModel.Matrix;
using VelraBex.DomainModel.Logic;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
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
    }
}
