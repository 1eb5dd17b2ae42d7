/*
 * Deletes model elements from the database by running one stored procedure per element type over
 * an OleDb connection. Each visit override passes a procedure name and a parameter name to a
 * shared private helper. The helper validates the element and the transaction, binds the element's
 * DatabaseId and executes the command inside the inherited transaction. OleDb failures come back
 * as DatabaseErrorException with the element attached.
 */
namespace Studio.Data.Library.Storage.DatabaseVisitors
{
    using System.Data;
    using Studio.Data.Model;
    using Studio.Data.Model.Exceptions.DatabaseAdapter;
    using Studio.Data.Model.Configuration;
    using Studio.Data.Model.Configuration.Connection;


    /// <summary>
    /// Visitor that turns each supported element type into a delete call; the connection and
    /// transaction are inherited from AbstractVisitor.
    /// </summary>
    internal class DeleteVisitor : AbstractVisitor
    {
        /// <summary>
        /// The connection goes to the base class and is read back through its Connection property.
        /// </summary>
        internal DeleteVisitor(OleDbConnection connection)
            : base(connection)
        {
        }


        #region private

        /// <summary>
        /// Checks run in this order: element input, then transaction, then the two names. A bad
        /// element or transaction is therefore reported before an empty query or parameter name.
        /// </summary>
        private void VisitAnyElement(IDatabaseElement element,
                                        string qryName,
                                        string paramName)
        {
            Utilities.CheckInput(element);
            CheckTransaction();

            if (string.IsNullOrEmpty(qryName) || string.IsNullOrEmpty(paramName))
            {
                throw new DatabaseAdapterException("Query name or parameter name is null or empty", element);
            }

            try
            {
                using (OleDbCommand insertCommand = new OleDbCommand(qryName, Connection))
                {
                    insertCommand.CommandType = CommandType.StoredProcedure;
                    // The parameter name gets an "@" prefix, so "paramBay" is sent as "@paramBay",
                    // holding the element's DatabaseId as an integer.
                    insertCommand.Parameters.Add("@" + paramName, OleDbType.Integer).Value = element.DatabaseId;
                    // Enlisting the command in the inherited Transaction makes the delete part of
                    // the caller's unit of work, so it is committed or rolled back outside this
                    // class.
                    insertCommand.Transaction = Transaction;
                    insertCommand.ExecuteNonQuery();
                }
            }
            catch (OleDbException exception)
            {
                // Only OleDbException is wrapped, with the original kept as the inner exception;
                // other exception types pass through unchanged.
                throw new DatabaseErrorException("OleDB Error", element, exception);
            }
        }

        #endregion //private


        #region AbstractVisitor members

        /// <summary>
        /// Each override below differs from the others only in the procedure and parameter names it
        /// hands to VisitAnyElement.
        /// </summary>
        public override void VisitACUser(ACUser element)
        {
            VisitAnyElement(element, "delQryACUser", "paramUser");
        }

        public override void VisitSubStation(DataSubStation element)
        {
            VisitAnyElement(element, "delQrySubstation", "paramSubstation");
        }

        public override void VisitVoltageLevel(DataVoltageLevel element)
        {
            VisitAnyElement(element, "delQryVoltageLevel", "paramVoltageLevel");
        }

        public override void VisitBay(DataBay element)
        {
            VisitAnyElement(element, "delQryBay", "paramBay");
        }

        public override void VisitDevice(DataDevice element)
        {
            VisitAnyElement(element, "delQryDevice", "paramDevice");
        }

        public override void VisitDevicePort(DataDevicePort element)
        {
            VisitAnyElement(element, "delQryDevicePort", "paramProtocol");
        }

        public override void VisitFileFolder(DataFileFolder element)
        {
            VisitAnyElement(element, "delQryFolder", "paramFolder");
        }

        public override void VisitFile(DataFile element)
        {
            VisitAnyElement(element, "delQryFile", "paramFile");
        }
        //! For Connections
        public override void VisitConnectionFolder(DataConnectionFolder element)
        {
        }

        public override void VisitSerialConnection(DataSerialConnection element)
        {
            VisitAnyElement(element, "delQrySerialConnection", "paramSerialConnection");
        }

        public override void VisitEthernetConnection(DataEthernetConnection element)
        {
            VisitAnyElement(element, "delQryEthernetConnection", "paramEthernetConnection");
        }

        public override void VisitModemConnection(DataModemConnection element)
        {
            VisitAnyElement(element, "delQryModemConnection", "paramModemConnection");
        }

        public override void VisitParallelConnection(DataParallelConnection element)
        {
            VisitAnyElement(element, "delQryParallelConnection", "paramParallelConnection");
        }


        #endregion //AbstractVisitor members

    }
}
