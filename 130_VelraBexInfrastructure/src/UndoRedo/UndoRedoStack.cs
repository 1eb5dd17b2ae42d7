using System.Collections.Generic;

namespace VelraBex.Infrastructure.UndoRedo
{
    /// <summary>
    /// Undo and redo stacks of commands. A command with RollbackCommandsCount n is a transaction
    /// marker: undoing it undoes the n steps done before it as one, and redo replays them.
    /// </summary>
    public class UndoRedoStack
    {
        private readonly Stack<ICommand> undo = new Stack<ICommand>();
        private readonly Stack<ICommand> redo = new Stack<ICommand>();

        public int UndoCount => undo.Count;

        public int RedoCount => redo.Count;

        public void Reset()
        {
            undo.Clear();
            redo.Clear();
        }

        /// <summary>
        /// Runs the command and records it; any redo history is dropped.
        /// </summary>
        public void Do(ICommand command)
        {
            command.Execute();
            undo.Push(command);
            redo.Clear();
        }

        public void Undo()
        {
            if (undo.Count == 0)
            {
                return;
            }

            var command = undo.Pop();
            command.UnExecute();
            redo.Push(command);
            for (int i = 0; i < command.RollbackCommandsCount && undo.Count > 0; i++)
            {
                var step = undo.Pop();
                step.UnExecute();
                redo.Push(step);
            }
        }

        public void Redo()
        {
            if (redo.Count == 0)
            {
                return;
            }

            var command = redo.Peek();
            if (command.RollbackCommandsCount > 0 || redo.Count == 1 || !IsGroupedStep())
            {
                redo.Pop();
                command.Execute();
                undo.Push(command);
                return;
            }

            // The steps of a transaction lie on the redo stack above their marker: replay them
            // and the marker as one.
            while (redo.Count > 0)
            {
                var step = redo.Pop();
                step.Execute();
                undo.Push(step);
                if (step.RollbackCommandsCount > 0)
                {
                    break;
                }
            }
        }

        private bool IsGroupedStep()
        {
            int depth = 0;
            foreach (var step in redo)
            {
                if (step.RollbackCommandsCount > 0)
                {
                    return depth <= step.RollbackCommandsCount;
                }

                depth++;
            }

            return false;
        }
    }
}
