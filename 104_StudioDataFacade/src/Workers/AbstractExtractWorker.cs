/*
 * Extract workers share a result path given at construction and a list of result elements that
 * derived workers fill through mResultElements. ResultElements hands out a read-only wrapper over
 * that same list, so elements added later are also visible through wrappers obtained earlier.
 */
#region Imports




using System.Collections.Generic;

using System.Collections.ObjectModel;



using Studio.Data.Model;

#endregion Imports



namespace Studio.Data.Facade.Workers
{
    public abstract class AbstractExtractWorker : AbstractConnectionRelatedWorker
    {

        protected readonly List<IElement> mResultElements = new List<IElement>();
        public string ResultPath { get; private set; }
        public ReadOnlyCollection<IElement> ResultElements
        { get { return mResultElements.AsReadOnly(); } }

        protected AbstractExtractWorker(string resultPath, IDataFacade facade)
            : this(resultPath, facade, true)
        {
        }



        protected AbstractExtractWorker(string resultPath, IDataFacade facade,

            bool closeConnectionOnDispose)

            : base(facade, closeConnectionOnDispose)

        {

            ResultPath = resultPath;


         }

        
    }

}
