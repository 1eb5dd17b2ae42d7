/*
 * Applies credentials to a repository path on a background thread and records whether they were
 * accepted. The strategy chosen by path prefix decides what applying means. The shared default
 * stores them as the global authentication object and re-runs the access check. The local strategy
 * connects a network resource instead. e.Result is true only when no exception occurred.
 */
using System;
using System.ComponentModel;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.Workers.RemoteAccess.Strategy;
using System.Threading;
using TORVATRA.Logger;

namespace TORVATRA.Driver.Workers.RemoteAccess
{

    public class SetAccessCredentialsWorker : BackgroundOperation
    {
        readonly string _remotePath;
        readonly RemoteCredential _credential;
        bool _isCredentialAccept;

        public bool IsCredentialAccept
        {
            get { return _isCredentialAccept; }
            private set { _isCredentialAccept = value; }
        }

        public SetAccessCredentialsWorker(string remotePath, RemoteCredential credential)
        {
            _remotePath = remotePath;
            _credential = credential;
        }

        #region Overrides of BackgroundOperation

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                Thread.CurrentThread.Priority = ThreadPriority.Lowest;

                RemoteAccessCommonStrategy strategy = RemoteAccessCommonStrategy.GetStrategyByPath(_remotePath);

                if (strategy == null)
                    throw new Exception("Cannot find strategy.");

                // The accept flag is the strategy's answer. An exception leaves it at its previous
                // value, false for a new worker.
                IsCredentialAccept = strategy.SetAccess(_remotePath, _credential);

                e.Result = true;
            }
            catch (Exception ex)
            {
                TORVATRALog.Debug(string.Format("Setting Access exception. Message : {0}", ex.Message));
                e.Result = false;
                // Rethrown after logging, so the failure reaches the completion event as its
                // Error.
                throw;
            }
            finally
            {
                // In the finally block, so DoWork subscribers are raised whether or not applying
                // the credentials failed.
                base.OnDoWork(e);
            }
        }

        #endregion
    }
}
