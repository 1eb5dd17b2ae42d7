/*
 * Internal contract for an action object that is run through a single Execute call, with no
 * arguments and no result.
 */
namespace Studio.Infrastructure
{
    #region ICommand

    internal interface ICommand
    {
        void Execute();
    }

    #endregion // ICommand
}
