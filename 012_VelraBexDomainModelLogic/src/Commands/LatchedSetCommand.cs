/*
 * Sets an output's latched flag. The previous flag is captured at construction, and undo writes
 * that flag back.
 */
using VelraBex.DomainModel.Logic.Commands.Abstract;

namespace VelraBex.DomainModel.Logic.Commands
{
    public class LatchedSetCommand<T> : LogicCommand<T> where T : Output
    {
        private readonly bool newLatched;
        private readonly bool oldLatched;

        public LatchedSetCommand(T output, bool isLatched) : base(output)
        {
            newLatched = isLatched;
            oldLatched = output.IsLatched;
        }

        public override void Execute()
        {
            LogicItem.InternalSetLatched(newLatched);
        }

        public override void UnExecute()
        {
            LogicItem.InternalSetLatched(oldLatched);
        }
    }
}
