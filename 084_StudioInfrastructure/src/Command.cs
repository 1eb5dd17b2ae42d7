/*
 * Represents one named command that several UI elements can trigger. Controls and tool strip items
 * are registered as invokers: their Click event, or a split button's ButtonClick, is hooked to one
 * shared handler, and Enabled and Visible are pushed to every invoker. When triggered by an
 * invoker or through Execute, the command raises Action with a CommandEventArgs that carries its
 * name and the original sender and arguments. It logs any exception a subscriber throws. Dispose
 * unhooks every invoker and empties the set.
 */
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Windows.Forms;

namespace Studio.Infrastructure
{
    public sealed class Command : IDisposable, ICommand
    {
        #region Members

        /// <summary>
        /// Keyed by the component itself, so it behaves as a set of invokers; adding a component
        /// that is already present throws.
        /// </summary>
        private readonly CommandInvokersSet mInvokers = new CommandInvokersSet();

        private string mName;
        /// <summary>
        /// Holds the last value set through Enabled; invokers added later are not updated to it,
        /// and the same goes for mVisibled.
        /// </summary>
        private bool mEnabled;
        private bool mVisibled;

        #endregion

        #region Events

        public event EventHandler<CommandEventArgs> Action;

        #endregion

        #region Properties

        public string Name
        {
            get
            {
                return this.mName;
            }
        }

        public bool Enabled
        {
            get
            {
                return this.mEnabled;
            }
            set
            {
                // Stores the value and applies it to every current invoker.
                this.InvokersEnabled(value);
            }
        }

        public bool Visible
        {
            get
            {
                return this.mVisibled;
            }
            set
            {
                this.InvokersVisible(value);
            }
        }

        #endregion

        #region Implementation of ICommand

        public Command(string name)
        {
            this.mName = name;
        }

        public void InvokerAdd(Control control)
        {
            // A control already in the set is ignored, so its Click handler is never hooked twice.
            if (this.mInvokers.Contains(control) == false)
            {
                this.mInvokers.Add(control);
                control.Click += this.OnInvokerClick;
            }
        }

        /// <summary>
        /// This overload has no Contains check, so adding the same item twice throws from the set
        /// before a second handler is hooked. The split-button test is an exact type match, so a
        /// subclass of ToolStripSplitButton is hooked through Click instead of ButtonClick.
        /// </summary>
        public void InvokerAdd(ToolStripItem control)
        {
            this.mInvokers.Add(control);
            if (control.GetType().Equals(typeof(ToolStripSplitButton)))
                (control as ToolStripSplitButton).ButtonClick += this.OnInvokerClick;
            else
                control.Click += this.OnInvokerClick;
        }

        public void InvokerRemove(Control control)
        {
            // Unhooking a handler that was never hooked and removing an absent control are both
            // no-ops.
            control.Click -= this.OnInvokerClick;
            this.mInvokers.Remove(control);
        }

        /// <summary>
        /// Unhooks Click, and ButtonClick for a ToolStripSplitButton.
        /// </summary>
        public void InvokerRemove(ToolStripItem control)
        {
            ToolStripSplitButton splitButton = control as ToolStripSplitButton;
            if (splitButton != null)
                splitButton.ButtonClick -= this.OnInvokerClick;
            control.Click -= this.OnInvokerClick;
            this.mInvokers.Remove(control);
        }

        public void Execute()
        {
            // The command itself is the sender here, so the tool strip handling in OnInvokerClick
            // is skipped.
            this.OnInvokerClick(this, EventArgs.Empty);
        }

        public void Execute(object sender, EventArgs e)
        {
            this.OnInvokerClick(sender, e);
        }

        #endregion
        
        /// <summary>
        /// For a tool strip item sender, the item is made unavailable and then available again, and
        /// its owner's tooltips are turned off while the Action subscribers run. The finally block
        /// turns the tooltips back on whatever they were before.
        /// </summary>
        private void OnInvokerClick(object sender, EventArgs e)
        {

            ToolStripItem item = sender as ToolStripItem;
            if (item != null)
            {
                item.Available = false;
                item.Available = true;
                if (item.Owner != null)
                {
                    item.Owner.ShowItemToolTips = false;
                }
            }

            CommandEventArgs eventArgs = new CommandEventArgs(this.Name, sender, e);
           
            // A subscriber's exception is logged and stops any later subscribers, and it never
            // reaches the invoker's click event.
            try
            {
                if (this.Action != null)                
                    this.Action(sender, eventArgs); 
            }
            catch (System.Exception exc)
            {
                Studio.Logger.EventLogger.Instance.WriteException(exc);
            }
            finally
            {
                if (item != null && item.Owner != null)
                {
                    item.Owner.ShowItemToolTips = true;
                }
            }
        }

        #region Service methods

        /// <summary>
        /// Viewing the set as Component lets one loop handle both kinds of invoker. A failure on
        /// one invoker is logged and the loop goes on with the rest; InvokersEnabled works the same
        /// way.
        /// </summary>
        private void InvokersVisible(bool value)
        {
            this.mVisibled = value;

            foreach (Component invoker in new ReadOnlyCollection<Component>(this.mInvokers))            
                try
                {
                    Control control = invoker as Control;
                    if (control != null)
                        control.Visible = value;
                    ToolStripItem item = invoker as ToolStripItem;
                    if (item != null)
                        item.Visible = value;
                }
                catch (System.Exception e)
                {
                    Studio.Logger.EventLogger.Instance.WriteException(e);
                }            	
        }

        private void InvokersEnabled(bool value)
        {
            this.mEnabled = value;
            foreach (Component invoker in new ReadOnlyCollection<Component>(this.mInvokers))
                try
                {
                    Control control = invoker as Control;
                    if (control != null)
                        control.Enabled = value;
                    ToolStripItem item = invoker as ToolStripItem;
                    if (item != null)
                        item.Enabled = value;
                }
                catch (System.Exception e)
                {
                    Studio.Logger.EventLogger.Instance.WriteException(e);
                }            	
        }

        #endregion

        #region Destruction

        /// <summary>
        /// Dispose(false) does nothing, so invokers stay hooked unless Dispose is called
        /// explicitly.
        /// </summary>
        ~Command()
        {
            this.Dispose(false);
        }

        public void Dispose()
        {
            try
            {
                this.Dispose(true);
            }
            finally
            {
                GC.SuppressFinalize(this);
            }
        }

        /// <summary>
        /// Unhooks invoker click handlers and clears the set.
        /// </summary>
        private void Dispose(bool disposing)
        {
            // For split buttons both ButtonClick and Click are unhooked, covering whichever one
            // InvokerAdd hooked.
            if (disposing)
            {
                foreach (Component invoker in new ReadOnlyCollection<Component>(this.mInvokers))
                {
                    Control control = invoker as Control;
                    if (control != null)
                        control.Click -= this.OnInvokerClick;
                    ToolStripItem item = invoker as ToolStripItem;
                    if (item != null)
                    {
                        ToolStripSplitButton splitButton = item as ToolStripSplitButton;
                        if (splitButton != null)
                            splitButton.ButtonClick -= this.OnInvokerClick;
                        item.Click -= this.OnInvokerClick;
                    }
                }
                this.mInvokers.Clear();
            }
        }

        #endregion
    }
}
