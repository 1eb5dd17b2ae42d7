/*
 * Base adapter that holds one bound Command. Only Bind sets it; Unbind and Dispose clear it.
 * Subclasses subscribe to a control's click event.
 */
using System;
using System.Windows.Forms;

namespace Studio.Infrastructure
{
    /// <summary>
    /// Adapter, která zajistí jednotnou správu více Invokerů pro konkrétní příkaz.
    /// </summary>
    class CommandInvokerAdapter : IDisposable
    {
        #region Properties

        protected Command Command { get; private set; }

        #endregion

        public virtual void Bind(Command command)
        {
            this.Command = command;
        }

        /// <summary>
        /// Clears the binding whichever command is passed.
        /// </summary>
        public virtual void Unbind(Command command)
        {
            this.Command = null;
        }

        #region IDisposable члены

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                this.Command = null;
            }

        }
        #endregion
    }

    class ButtonCommandInvokerAdapter : CommandInvokerAdapter
    {
        /// <summary>
        /// Each call adds another Click subscription, so adding the same button twice makes one
        /// click execute the command twice.
        /// </summary>
        public void AddInvoker(Button control)
        {
            control.Click += this.OnControlClick;
        }

        private void OnControlClick(object sender, EventArgs e)
        {
            // Passes the button and its event arguments on unchanged. Bind must have been called,
            // since Command is null before that and after Unbind or Dispose.
            this.Command.Execute(sender, e);
        }
    }

    class ToolStripButtonCommandInvokerAdapter : CommandInvokerAdapter
    {
        public void AddInvoker(ToolStripButton control)
        {
            control.Click += this.OnControlClick;
        }

        private void OnControlClick(object sender, EventArgs e)
        {
          
        }
    }
}
