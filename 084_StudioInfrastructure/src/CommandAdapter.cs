/*
 * Base class that holds a bound Command for subclasses: Bind stores it and Unbind clears it. A
 * button variant subscribes to a button's Click event.
 */
using System;
using System.Windows.Forms;

namespace Studio.Infrastructure
{
    class CommandAdapter :IDisposable
    {
        #region members

        protected Command mCommand;

        #endregion

        public virtual void Bind(Command command)
        {
            this.mCommand = command;
        }

        /// <summary>
        /// The argument is not compared with the bound command.
        /// </summary>
        public virtual void Unbind(Command command)
        {
            this.mCommand = null;
        }

        #region IDisposable Members

        public void Dispose()
        {

        }

        protected virtual void Dispose(bool disposing)
        {

        }

        #endregion
    }

    class ButtonCommandAdapter : CommandAdapter
    {

        public void AddInvoker(Button control)
        {
            control.Click += this.OnControlClick;
        }

        private void OnControlClick(object sender, EventArgs e)
        {
            
        }
    }
}
