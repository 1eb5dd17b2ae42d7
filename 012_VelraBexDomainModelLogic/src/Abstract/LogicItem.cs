using System.Collections.Generic;
using System.Linq;
using VelraBex.DomainModel.Logic.Commands.Connections;
using VelraBex.DomainModel.Logic.Enums;
using VelraBex.DomainModel.Logic.Exceptions;
using VelraBex.DomainModel.Logic.Factories;
using VelraBex.Infrastructure.Domain.Logic;

namespace VelraBex.DomainModel.Logic.Abstract
{
    /// <summary>
    /// Represents base class for logic elements.
    /// </summary>
    public abstract class LogicItem : ILogicItem
    {
        /// <summary>
        /// Gets the index to rebuild items in the correct order (for serialization purposes).
        /// </summary>
        /// <remarks>
        /// This property is used to temporarily persist the position of the items in the final logic, 
        /// so that the corresponding logic script blocks and lines can be built later.
        /// This value is included in serialization/deserialization process, but only to ensure correct restoration 
        /// of signal and connection order. Once the final logic is built, this value loses its validity and is ignored.
        /// </remarks>
        public int ItemsBuildIndex { get; set; } = -1;

        /// <summary>
        /// Gets the initial X position used during logic layout and serialization.
        /// </summary>
        /// <remarks>
        /// This temporary value represents the horizontal position where the item should be initially placed.  
        /// It acts as a first rough estimation; the final X position of the item is determined later based on both  
        /// its initial position and the relative positional order of its input items.  
        /// </remarks>
        public double? InitialPositionX { get; private set; }

        /// <summary>
        /// Gets the initial Y position used during logic layout and serialization.
        /// </summary>
        /// <remarks>
        /// This temporary value represents the vertical position where the item should be initially placed.  
        /// It acts as a first rough estimation; the final Y position of the item is determined later based on both  
        /// its initial position and the relative positional order of its input items.  
        /// </remarks>
        public double? InitialPositionY { get; private set; }

        /// <summary>
        /// Gets item row.
        /// </summary>
        public int? RowIndex { get; protected set; }

        /// <summary>
        /// Gets item index in row.
        /// </summary>
        public int InRowIndex { get; protected set; }

        /// <summary>
        /// Represents ordering number in live logic.
        /// </summary>
        public virtual int? OrderNumber { get; }

        /// <summary>
        /// One connection object sits on both ends: the target's Inputs and the source's Outputs.
        /// </summary>
        protected internal virtual IList<IConnection> Inputs { get; }

        protected internal virtual IList<IConnection> Outputs { get; }

        /// <summary>
        /// Refers to LogicWorkspace which contains this item.
        /// It is setup whenever item is added to some logic workspace. 
        /// </summary>
        protected internal LogicWorkspace LogicWorkspace { get; private set; }

        /// <summary>
        /// Identifies unique element for hardware logic.
        /// </summary>
        public string TagId { get; set; }

        /// <summary>
        /// Gets value indicating whether logic item is valid.
        /// </summary>
        public abstract bool IsValid { get; }

        protected LogicItem()
        {
            // Both lists exist from construction, so base code can add to them without a null
            // check.
            Inputs = new List<IConnection>();
            Outputs = new List<IConnection>();
        }

        /// <summary>
        /// Called by visual part to setup rowIndex of items.
        /// </summary>
        /// <param name="rowIndex">Row index of item</param>
        /// <param name="inRowIndex">Item index in row</param>
        public virtual void SetRowIndex(int rowIndex, int inRowIndex = 0)
        {
            // Set by the visual layer. InRowIndex falls back to 0 when only a row is given.
            RowIndex = rowIndex;
            InRowIndex = inRowIndex;
        }

        /// <summary>
        /// Called by logicWorkspace whenever new item is added into logic workspace.
        /// There are not necessary connections between particular items so setup cannot build connection.
        /// </summary>
        internal virtual void Setup(LogicWorkspace logicWorkspace)
        {
            // Only stores the reference. Connections are built later through the add commands.
            LogicWorkspace = logicWorkspace;
        }

        /// <summary>
        /// Removes connection.
        /// </summary>
        /// <param name="connection">Connection which will be removed</param>
        internal void RemoveInputConnection(IConnection connection)
        {
            // connection.In is cast with 'as', so an endpoint that is not a LogicItem reaches the
            // command as null.
            LogicWorkspace.Do(new RemoveInputConnectionCommand<LogicItem, IConnection>(this, connection.In as LogicItem, connection, LogicWorkspace));
        }

        internal void RemoveOutputConnection(IConnection connection)
        {
            LogicWorkspace.Do(new RemoveOutputConnectionCommand<LogicItem, IConnection>(this, connection.Out as LogicItem, connection, LogicWorkspace));
        }

        /// <summary>
        /// Adds input connection.
        /// </summary>
        /// <typeparam name="T">Type of connection</typeparam>
        /// <param name="inputLogicItem">Input logic item</param>
        /// <param name="isUserInteractionConnection">The value indicating whether the connection is being created by users action</param>
        protected void AddInputConnection<T>(LogicItem inputLogicItem, bool isUserInteractionConnection = true) where T : IConnection
        {
            // Goes through the workspace Do so the link can be undone. Setup must have run first,
            // or LogicWorkspace is null here.
            LogicWorkspace.Do(new AddInputConnectionCommand<LogicItem, T>(this, inputLogicItem, isUserInteractionConnection, LogicWorkspace.CommandContext));
        }

        /// <summary>
        /// Adds input connection using AddInputConnectionCommand
        /// </summary>
        /// <typeparam name="T">Type of connection</typeparam>
        /// <param name="inputLogicItem">Input logic item</param>
        /// <param name="isUserInteractionConnection">The value indicating whether the connection is being created by users action</param>
        internal void InternalAddInputConnection<T>(LogicItem inputLogicItem, bool isUserInteractionConnection) where T : IConnection
        {
            // Throws LogicException before any list or script is changed.
            ValidateWorkspaceLogicItemAdded();

            IConnection connection = ConnectionFactory.CreateConnection<T>(inputLogicItem, this);

            // Connections not made by user action are added to both lists but are not written to
            // the script here.
            if (isUserInteractionConnection)
            {
                LogicScriptConnectionManager.AddConnection(LogicWorkspace.LogicScript, connection);
            }

            // The connection is stored on both ends. Removal must drop it from both, or one side
            // keeps a stale link.
            Inputs.Add(connection);
            inputLogicItem.Outputs.Add(connection);
        }

        /// <summary>
        /// Removes input connection.
        /// </summary>
        /// <param name="inputLogicItem">Input logic item</param>
        protected void RemoveInputConnection(LogicItem inputLogicItem)
        {
            // Matches the first connection from that item of any type. It is null when none
            // exists.
            LogicWorkspace.Do(new RemoveInputConnectionCommand<LogicItem, IConnection>(this, inputLogicItem, Inputs.FirstOrDefault(x => x.In == inputLogicItem), LogicWorkspace));
        }
        /// <summary>
        /// Removes input connection using RemoveInputConnectionCommand.
        /// </summary>
        /// <typeparam name="T">Type of connection.</typeparam>
        /// <param name="inputLogicItem">Input logic item</param>
        internal void InternalRemoveInputConnection<T>(LogicItem inputLogicItem)
        {
            ValidateWorkspaceLogicItemAdded();

            // Matches the exact runtime type, so a connection of a type derived from T is not
            // found.
            IConnection item = Inputs.FirstOrDefault(x => x.In == inputLogicItem && x.GetType() == typeof(T));
            // With no match, nothing changes and the script is left untouched.
            if (item != null)
            {
                LogicScriptConnectionManager.RemoveConnection(LogicWorkspace.LogicScript, item);

                Inputs.Remove(item);
                inputLogicItem.Outputs.Remove(item);
            }
        }

        /// <summary>
        /// Adds output connection.
        /// </summary>
        /// <typeparam name="T">Type of connection</typeparam>
        /// <param name="outputLogicItem">Out logic item</param>
        /// <param name="isUserInteractionConnection">The value indicating whether the connection is being created by users action</param>
        protected void AddOutputConnection<T>(LogicItem outputLogicItem, bool isUserInteractionConnection) where T : IConnection
        {
            // Same pattern as AddInputConnection, with this item as the source.
            LogicWorkspace.Do(new AddOutputConnectionCommand<LogicItem, T>(this, outputLogicItem, isUserInteractionConnection, LogicWorkspace.CommandContext));
        }
        
        /// <summary>
        /// Adds output connection by AddOutputConnectionCommand
        /// </summary>
        /// <typeparam name="T">Type of connection</typeparam>
        /// <param name="outputLogicItem">Out logic item</param>
        /// <param name="isUserInteractionConnection">The value indicating whether the connection is being created by users action</param>
        internal void InternalAddOutputConnection<T>(LogicItem outputLogicItem, bool isUserInteractionConnection) where T : IConnection
        {
            ValidateWorkspaceLogicItemAdded();

            // The connection runs from this item to outputLogicItem, the reverse of the input
            // case.
            IConnection connection = ConnectionFactory.CreateConnection<T>(this, outputLogicItem);

            if (isUserInteractionConnection)
            {
                LogicScriptConnectionManager.AddConnection(LogicWorkspace.LogicScript, connection);
            }

            Outputs.Add(connection);
            outputLogicItem.Inputs.Add(connection);
        }

        /// <summary>
        /// Removes output connection.
        /// </summary>
        /// <param name="outputLogicItem">Out logic item which will be disconnected</param>
        protected void RemoveOutputConnection(LogicItem outputLogicItem)
        {
            // Matches the first outgoing connection to that item of any type. It is null when none
            // exists.
            LogicWorkspace.Do(new RemoveOutputConnectionCommand<LogicItem, IConnection>(this, outputLogicItem, Outputs.FirstOrDefault(x => x.Out == outputLogicItem), LogicWorkspace));
        }

        /// <summary>
        /// Removes output connection using RemoveOutputConnectionCommand.
        /// </summary>
        /// <typeparam name="T">Type of connection</typeparam>
        /// <param name="outputLogicItem">Out logic item which will be disconnected</param>
        internal void InternalRemoveOutputConnection<T>(LogicItem outputLogicItem)
        {
            ValidateWorkspaceLogicItemAdded();

            // Same exact-type match as on the input side.
            IConnection item = Outputs.FirstOrDefault(x => x.Out == outputLogicItem && x.GetType() == typeof(T));

            LogicScriptConnectionManager.RemoveConnection(LogicWorkspace.LogicScript, item);

            if (item != null)
            {
                Outputs.Remove(item);
                outputLogicItem.Inputs.Remove(item);
            }
        }

        private void ValidateWorkspaceLogicItemAdded()
        {
            // A null LogicScript is read as meaning the item is not in a workspace.
            if (LogicWorkspace.LogicScript == null)
            {
                throw new LogicException("This element is not added into workspace. Add element into workspace first.", CompilationError.BuilderError);
            }
        }

        /// <summary>
        /// Both coordinates are set together. They stay null until this is called.
        /// </summary>
        public void SetInitPoint(double initPointX, double initPointY)
        {
            InitialPositionX = initPointX;
            InitialPositionY = initPointY;
        }
    }
}
