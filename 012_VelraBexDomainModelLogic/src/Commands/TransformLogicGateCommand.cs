/*
 * Swaps one gate for another in the workspace's gate list. Execute removes the original and
 * appends the target, and UnExecute does the reverse. The gate being added always goes to the end
 * of the list, so neither step keeps the original position.
 */
using System.Collections.Generic;
using VelraBex.DomainModel.Logic.Abstract.LogicGates;
using VelraBex.DomainModel.Logic.Commands.Abstract;

namespace VelraBex.DomainModel.Logic.Commands
{
    public class TransformLogicGateCommand<T> : LogicCommand<T> where T : LogicGate
    {
        private readonly T targetLogicGate;
        private readonly LogicWorkspace workspace;

        public TransformLogicGateCommand(T logicItem, T targetLogicGate, LogicWorkspace workspace) : base(logicItem)
        {
            this.targetLogicGate = targetLogicGate;
            this.workspace = workspace;
        }

        public override void Execute()
        {
            workspace.LogicGates.Remove(LogicItem);
            workspace.LogicGates.Add(targetLogicGate);
        }

        public override void UnExecute()
        {
            workspace.LogicGates.Remove(targetLogicGate);
            workspace.LogicGates.Add(LogicItem);
        }
    }
}
