using System.Collections.Generic;
using System.ComponentModel;
using TORVATRA.Driver.Interface;

namespace TORVATRA.Workers
{
    /// <summary>
    /// Fetches the list of installed data models from the service in the background.
    /// </summary>
    public class ModelListWorker : BackgroundWorker
    {
        private readonly TORVATRAServiceProxy mProxy;

        public ModelListWorker(TORVATRAServiceProxy proxy)
        {
            mProxy = proxy;
            WorkerReportsProgress = true;
            WorkerSupportsCancellation = true;
            ResultList = new List<IElement>();
        }

        public List<IElement> ResultList { get; private set; }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            ResultList = mProxy.GetLocalModelsList() ?? new List<IElement>();
        }
    }
}
