#region Using Directives

using System;
using System.Collections.Generic;

#endregion

namespace FennoZa.S1.Studio.DiagnosticTool.Information
{
    /// <summary>
    /// Base class for collectors that gather diagnostic information as title/message pairs.
    /// </summary>
    public abstract class AbstractCollector : ICollector
    {
        #region Fields

        /// <summary>
        /// List of items.
        /// </summary>
        private readonly Queue<KeyValuePair<string, string>> items = new Queue<KeyValuePair<string, string>>();

        /// <summary>
        /// Items have been collected already
        /// </summary>
        private bool isCollected = false;

        /// <summary>
        /// Information type
        /// </summary>
        private string mInformationType;

        #endregion // Fields

        #region Ctor

        /// <summary>
        /// Initializes a new instance of <see cref="AbstractCollector"/> for the given
        /// information type.
        /// </summary>
        /// <param name="informationType"></param>
        public AbstractCollector(string informationType)
        {
            mInformationType = informationType;
        }

        #endregion // Ctor

        #region Basic methods

        /// <summary>
        /// Collects the information once; failures are wrapped in a <see cref="CollectingException"/>.
        /// </summary>
        public void Collect()
        {
            // isCollected is set in the finally block, so a failing OnCollect is never retried. A
            // later Collect does nothing and leaves whatever items were reported before the
            // failure.
            try
            {
                if (!isCollected)
                    OnCollect();
            }
            catch (Exception e)
            {
                // Every exception from OnCollect reaches the caller as a CollectingException, with
                // the original exception as InnerException.
                throw new CollectingException(e);
            }
            finally
            {
                // avoids double intialization
                isCollected = true;
            }
        }

        /// <summary>
        /// Performs the actual collection of the items.
        /// </summary>
        protected abstract void OnCollect();

        /// <summary>
        /// Validate and report
        /// </summary>
        /// <param name="rule">Rule</param>
        /// <param name="title">Title</param>
        /// <param name="message">Message</param>
        /// <returns>Rule evaluation.</returns>
        protected bool Verify(bool rule, string title, string message)
        {
            // The rule states the failure condition: it is reported only when true. The return
            // value lets callers stop at the first failed check.
            if (rule)
                Report(title, message);

            return rule;
        }

        /// <summary>
        /// Reports error.
        /// </summary>
        /// <param name="title">Error title.</param>
        protected void Report(string title)
        {
            Report(title, String.Empty);
        }

        /// <summary>
        /// Reports error.
        /// </summary>
        /// <param name="title">Error title.</param>
        /// <param name="message">Error message.</param>
        protected void Report(string title, string message)
        {
            KeyValuePair<string, string> item = new KeyValuePair<string, string>(title, message);
            Items.Enqueue(item);
        }

        #endregion // Basic methods

        #region Properties

        /// <summary>
        /// List of items.
        /// </summary>
        protected Queue<KeyValuePair<string, string>> Items
        {
            get { return items; }
        }

        /// <summary>
        /// Collected items; collects them first if not done yet.
        /// </summary>
        public virtual IEnumerable<KeyValuePair<string, string>> Collected
        {
            // The first read can throw CollectingException. Later reads never throw, because
            // isCollected is then true and the partial queue is returned.
            get
            {
                if (!isCollected)
                    Collect();

                // This is the live queue, not a copy, so items reported after this read still
                // appear in it.
                return items;
            }
        }

        /// <summary>
        /// Information type
        /// </summary>
        public string InformationType
        {
            get { return mInformationType; }
        }

        #endregion // Properties
    }
}
