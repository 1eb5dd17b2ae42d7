/*
 * Declares an internal command contract with a single parameterless Execute method.
 */
namespace Studio.Tools.CCT.View.Commands
{
    interface ICommand
    {
        void Execute();
    }
}
