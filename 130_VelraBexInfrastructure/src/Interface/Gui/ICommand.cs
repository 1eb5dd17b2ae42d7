namespace VelraBex.Infrastructure.Interface.Gui
{
    /// <summary>
    /// A command of the GUI that can be run and says whether it can run.
    /// </summary>
    public interface ICommand
    {
        bool CanExecute(object parameter);
        void Execute(object parameter);
    }
}
