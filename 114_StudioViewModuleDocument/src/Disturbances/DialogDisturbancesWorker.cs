/*
 * A BackgroundWorker subclass whose work and completion overrides only call the base behaviour.
 * OnRunWorkerCanceled is an empty virtual hook that is never called here.
 */
using System.ComponentModel;


namespace Studio.View.Module.Document.Disturbances
{
    internal class DialogDisturbancesWorker : BackgroundWorker
    {
        internal DialogDisturbancesWorker()
        {
            // Do nothing
        }


        protected override void OnDoWork(System.ComponentModel.DoWorkEventArgs e)
        {
            base.OnDoWork(e);
        }

        protected override void OnRunWorkerCompleted(System.ComponentModel.RunWorkerCompletedEventArgs e)
        {
            base.OnRunWorkerCompleted(e);
        }


        protected virtual void OnRunWorkerCanceled() {}
    }
}
