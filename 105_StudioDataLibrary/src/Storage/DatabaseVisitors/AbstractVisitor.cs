using System;
using System.Data.OleDb;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;
using Studio.Data.Model.Configuration.Connection;

namespace Studio.Data.Library.Storage.DatabaseVisitors
{
    /// <summary>
    /// Base for the select, update, delete and insert visitors. DatabaseAdapter owns the connection
    /// and sets Transaction around each call, then clears it again.
    /// </summary>
    internal abstract class AbstractVisitor : IVisitor, IDisposable
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="AbstractVisitor"/> class.
        /// </summary>
        /// <param name="connection">The connection.</param>
        /// <exception cref="System.ArgumentNullException">connection</exception>
        internal AbstractVisitor(OleDbConnection connection)
        {
            if (connection == null)
            {
                throw new ArgumentNullException("connection");
            }

            Connection = connection;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the transaction.
        /// </summary>
        /// <value>The transaction.</value>
        internal OleDbTransaction Transaction { get; set; }

        /// <summary>
        /// Gets the connection.
        /// </summary>
        /// <value>The connection.</value>
        internal OleDbConnection Connection { get; private set; }

        #endregion

        #region IVisitor Members

        /// <summary>
        /// Visits the sub station.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitSubStation(DataSubStation element);
        /// <summary>
        /// Visits the voltage level.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitVoltageLevel(DataVoltageLevel element);
        /// <summary>
        /// Visits the bay.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitBay(DataBay element);
        /// <summary>
        /// Visits the device.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitDevice(DataDevice element);

        /// <summary>
        /// Visits the device port.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitDevicePort(DataDevicePort element);
        /// <summary>
        /// Visits the file folder.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitFileFolder(DataFileFolder element);
        /// <summary>
        /// Visits the file.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitFile(DataFile element);
        /// <summary>
        /// Visits the serial connection.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitSerialConnection(DataSerialConnection element);
        /// <summary>
        /// Visits the modem connection.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitModemConnection(DataModemConnection element);
        /// <summary>
        /// Visits the ethernet connection.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitEthernetConnection(DataEthernetConnection element);

        /// <summary>
        /// Visits the parallel connection.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitParallelConnection(DataParallelConnection element);

        /// <summary>
        /// Visits the communication folder.
        /// </summary>
        /// <param name="element">The element.</param>
        public abstract void VisitConnectionFolder(DataConnectionFolder element);

        /// <summary>
        /// Visits the element.
        /// </summary>
        /// <param name="element">The element.</param>
        public void VisitContainer(DataContainer element)
        {
            
        }

        /// <summary>
        /// Default no-ops. A derived visitor that does not override one of these does nothing for
        /// that element type.
        /// </summary>
        public virtual void VisitStorage(DataStorage element) { }

        public virtual void VisitACUser(ACUser element)
        {
            
        }

        public virtual void VisitACDefaultLevel(ACDefaultLevel element)
        {
            
        }

        #endregion

        #region Methods

        /// <summary>
        /// Checks the transaction.
        /// </summary>
        /// <exception cref="System.ArgumentNullException">Transaction is null.</exception>
        internal void CheckTransaction()
        {
            // Visitor methods that call this require the adapter to have run BeginTransaction. The
            // reported parameter name is "mTransaction".
            if (Transaction == null)
            {
                throw new ArgumentNullException("mTransaction");
            }
        }

        #endregion

        #region Implementation of IDisposable

        /// <summary>
        /// Dispose Visitor.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes the specified disposing.
        /// </summary>
        /// <param name="disposing">if set to <c>true</c> [disposing].</param>
        protected virtual void Dispose(bool disposing)
        {
            // Only drops references. The connection and transaction are not closed here, because
            // DatabaseAdapter closes and disposes them.
            if (disposing)
            {
                Transaction = null;
                Connection = null;
            }
        }

        #endregion
    }
}
