/*
 * Checks on a background thread whether a remote or local repository path can be reached. OnDoWork
 * picks a strategy from the path's scheme. When built with credentials, it first installs them as
 * the process-wide authentication object. It then stores the strategy's answer in HasAccess.
 * e.Result only says whether the check ran without an exception; the access answer itself is in
 * HasAccess.
 */
using System;
using System.ComponentModel;
using System.Threading;
using TORVATRA.Logger;
using TORVATRA.Driver.Common;
using TORVATRA.Driver.ServiceSharedClasses;
using TORVATRA.Driver.Workers.Interface;
using TORVATRA.Driver.Workers.RemoteAccess.Strategy;

namespace TORVATRA.Driver.Workers.RemoteAccess
{
    public class CheckAccessWorker : BackgroundOperation
    {
        readonly string _remotePath;
        bool _hasAccess;
        readonly AuthData _authData;
        readonly bool _checkCredential = false;

        public bool HasAccess
        {
            get { return _hasAccess; }
            private set { _hasAccess = value; }
        }

        public CheckAccessWorker(string remotePath)
        {
            _remotePath = remotePath;
        }

        /// <summary>
        /// Chains to the path-only constructor and turns on installing the given credentials before
        /// the check.
        /// </summary>
        public CheckAccessWorker(string remotePath, AuthData authData):this(remotePath)
        {
            _authData = authData;
            _checkCredential = true;
        }


        #region Overrides of BackgroundOperation

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            try
            {
                // Lowers the priority of the thread running the work so the check yields to other
                // threads.
                Thread.CurrentThread.Priority = ThreadPriority.Lowest;

                RemoteAccessCommonStrategy strategy = RemoteAccessCommonStrategy.GetStrategyByPath(_remotePath);

                // The factory as shown falls back to the local strategy for unknown prefixes, so
                // this only guards against a null return.
                if (strategy == null)
                    throw new Exception("Cannot find strategy.");

                // Credentials go into the shared TORVATRAAuth.AuthObject, which stays set for later
                // operations after this check.
                if (_checkCredential)
                    TORVATRAAuth.AuthObject = _authData;

                // False means access was refused; errors other than the ones the strategy maps to
                // true or false come out as exceptions.
                HasAccess = strategy.CheckAccess(_remotePath);

                e.Result = true;
            }
            catch (Exception ex)
            {
                TORVATRALog.Debug(string.Format("Checking Access exception. Message : {0}", ex.Message));
                e.Result = false;
                // Rethrowing lets BackgroundWorker report the failure through the completion
                // event's Error.
                throw;
            }
            finally
            {
                // Raises the DoWork event in the finally block, so subscribers still run after a
                // failed check.
                base.OnDoWork(e);
            }
        }

        #endregion
    }
}
