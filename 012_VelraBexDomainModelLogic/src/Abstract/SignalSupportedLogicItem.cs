/*
 * Binds a logic item to a signal and keeps the workspace's logic script connections in step when
 * that binding changes. ChangeSignal sends the change through LogicWorkspace.Do as a
 * SignalChangeCommand, and InternalChangeSignal does the work: it withdraws this item's script
 * connections, swaps the signal, then re-adds them along with those of items that newly share the
 * signal. The add and remove helpers mirror each other, handling Input, LogicOutput and Output
 * items and touching only connections whose Has... flag is set. LogicWorkspace must already be
 * assigned by Setup before ChangeSignal or the internal methods are called.
 */
using System.Collections.Generic;
using System.Linq;
using DataModel.Matrix;
using VelraBex.DomainModel.Logic.Commands;
using VelraBex.DomainModel.Logic.Commands.Connections;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Abstract
{
    /// <summary>
    /// It is base logic item which signal is editable (but not necessary)
    /// </summary>
    public abstract class SignalSupportedLogicItem : LogicItem, IMappingNeededLogicItem
    {
        public abstract bool IsDuplicated { get; }

        /// <summary>
        /// Items mapped to the same signal and being in single workspace
        /// </summary>
        protected abstract IList<IMappingNeededLogicItem> GetOtherItems();

        public Signal Signal { get; private set; }

        /// <summary>
        /// A signal whose DbName is null or empty counts as unmapped, the same as having no signal
        /// at all.
        /// </summary>
        public bool IsMapped => Signal != null && !string.IsNullOrEmpty(Signal.DbName);

        public bool IsActiveSignal { get; private set; }

        /// <summary>
        /// Refers to position of signal in live/generic mode. It is not position of logic item.
        /// </summary>
        public override int? OrderNumber => Signal?.OrderNumber;

        protected SignalSupportedLogicItem()
        {
        }

        protected SignalSupportedLogicItem(Signal signal)
        {
            Signal = signal;
        }

        public virtual void ChangeSignal(Signal signal)
        {
            // Compares by reference, so passing the same Signal instance issues no command, while
            // an equal but distinct instance still does.
            if (!ReferenceEquals(this.Signal, signal))
            {
                this.LogicWorkspace.Do(new SignalChangeCommand<SignalSupportedLogicItem>(this, signal));
            }
        }
        
        internal virtual void SetAsActiveSignal()
        {
            IsActiveSignal = true;
        }

        internal virtual void SetAsUnActiveSignal()
        {
            IsActiveSignal = false;
        }

        /// <summary>
        /// Runs when SignalChangeCommand executes, not directly from ChangeSignal.
        /// </summary>
        internal void InternalChangeSignal(Signal signal)
        {
            // This item's connections are removed before Signal is reassigned and added back
            // afterwards.
            RemoveLogicScriptConnections(this);
            // GetOtherItems is called before and after the assignment, so the two lists capture
            // the peers of the old signal and the peers of the new one.
            var relatedItems = GetOtherItems();
            var relatedNotDuplicatedItems = relatedItems.Where(x => !x.IsDuplicated).ToList();

            Signal = signal;

            var relatedItemsNew = GetOtherItems();
            var relatedNotDuplicatedItemsNew = relatedItemsNew.Where(x => !x.IsDuplicated).ToList();

            AddLogicScriptConnections(this);

            // Only newly gained non-duplicated peers get their connections added; for example,
            // with old peers {A} and new peers {A, B}, only B is processed, since A's entries are
            // already present.
            foreach (var logicItem in relatedNotDuplicatedItemsNew.Except(relatedNotDuplicatedItems).ToList())
            {
                AddLogicScriptConnections(logicItem);
            }
        }

        /// <summary>
        /// Refreshes only this item's own entries in the logic script; other items mapped to the
        /// same signal are left untouched.
        /// </summary>
        internal void UpdateConnections()
        {
            RemoveLogicScriptConnections(this);
            AddLogicScriptConnections(this);
        }

        /// <summary>
        /// Input contributes its first output and Output its first input, while LogicOutput
        /// contributes its first input plus every output; items of any other type are ignored.
        /// First() throws on an empty list, so each call sits behind the matching Has... flag.
        /// </summary>
        private void AddLogicScriptConnections(IMappingNeededLogicItem item)
        {
            switch (item)
            {
                case Input inputItem:
                {
                    if (inputItem.HasLogicGateConnection)
                    {
                        LogicScriptConnectionManager.AddConnection(LogicWorkspace.LogicScript, inputItem.Outputs.First());
                    }

                    break;
                }
                case LogicOutput logicOutputItem:
                {
                    if (logicOutputItem.HasLogicGateConnection)
                    {
                        LogicScriptConnectionManager.AddConnection(LogicWorkspace.LogicScript, logicOutputItem.Inputs.First());
                    }

                    if (logicOutputItem.HasOutputConnection)
                    {
                        foreach (var outputInput in logicOutputItem.Outputs)
                        {
                            LogicScriptConnectionManager.AddConnection(LogicWorkspace.LogicScript, outputInput);
                        }
                    }

                    break;
                }
                case Output outputItem:
                {
                    if (outputItem.HasLogicOutputConnection)
                    {
                        LogicScriptConnectionManager.AddConnection(LogicWorkspace.LogicScript, outputItem.Inputs.First());
                    }

                    break;
                }
            }
        }
        
        /// <summary>
        /// Uses the same type cases and guards as AddLogicScriptConnections, so a remove followed
        /// by an add restores the same set of connections.
        /// </summary>
        private void RemoveLogicScriptConnections(IMappingNeededLogicItem item)
        {
            switch (item)
            {
                case Input inputItem:
                {
                    if (inputItem.HasLogicGateConnection)
                    {
                        LogicScriptConnectionManager.RemoveConnection(LogicWorkspace.LogicScript, inputItem.Outputs.First());
                    }

                    break;
                }
                case LogicOutput logicOutputItem:
                {
                    if (logicOutputItem.HasLogicGateConnection)
                    {
                        LogicScriptConnectionManager.RemoveConnection(LogicWorkspace.LogicScript, logicOutputItem.Inputs.First());
                    }

                    if (logicOutputItem.HasOutputConnection)
                    {
                        foreach (var outputInput in logicOutputItem.Outputs)
                        {
                            LogicScriptConnectionManager.RemoveConnection(LogicWorkspace.LogicScript, outputInput);
                        }
                    }

                    break;
                }
                case Output outputItem:
                {
                    if (outputItem.HasLogicOutputConnection)
                    {
                        LogicScriptConnectionManager.RemoveConnection(LogicWorkspace.LogicScript, outputItem.Inputs.First());
                    }

                    break;
                }
            }
        }
    }
}
