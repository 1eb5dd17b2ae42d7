/*
 * A fixed lookup table, built entirely in the constructor, that maps a connection being considered
 * (protocol and port) to a row of states. Each row maps a combination of connections already in
 * use to a ConnectionState; a combination holds one optional Courier or IEC103 key in each of the
 * serial, Ethernet and modem slots. The ten column keys are created once and shared by every row,
 * and BuildOrderedRow pairs them with each row's ten states by position. Lookups rely on
 * RestrictedConnectionKey comparing by value, so a newly built key with the same three slots finds
 * the same cell.
 */
using System.Collections.Generic;
using Studio.Data.Driver;
using Studio.Data.Model;
using Studio.Data.Model.Configuration;

namespace Studio.Data.Facade.Connection.Restricted
{
	/// <summary>
    /// Defines the rules that will be followed on the avaiablity of cammunication protocols for all devices.
    /// Matrix is not a Matrix in mathematical sense because id does not have 
    /// square dimensions.
	/// </summary>
	internal class PolicyMatrix : Dictionary<ConnectionKey, ConsideredConnectionStates>
    {
		/// <summary>
		/// Dictionary.Add throws on a duplicate key, so the ten row keys must all differ under
		/// ConnectionKey's own equality. The two ConnectionKeyWithFTM rows can sit beside the plain
		/// Courier serial and Ethernet rows only if they compare unequal to them.
		/// </summary>
		public PolicyMatrix()
			: base()
		{
            #region Assemble keys.

            // Column order, given as (serial, Ethernet, modem): 0 Courier serial; 1 Courier
            // Ethernet; 2 IEC103 Ethernet; 3 Courier serial plus IEC103 Ethernet; 4 Courier modem;
            // 5 IEC103 modem; 6 Courier serial plus IEC103 modem; 7 Courier Ethernet plus IEC103
            // modem; 8 IEC103 Ethernet plus Courier modem; 9 nothing in use. Every state array
            // below is read against this order, so inserting or moving a key here changes the
            // meaning of every row.
            RestrictedConnectionKey[] consideringConnections = new RestrictedConnectionKey[]{
                new RestrictedConnectionKey(new ConnectionKey(ProtocolTypeEnum.Courier, PortTypeEnum.Serial), null, null),
                new RestrictedConnectionKey(null, new ConnectionKey(ProtocolTypeEnum.Courier, PortTypeEnum.Ethernet), null),
                new RestrictedConnectionKey(null, new ConnectionKey(ProtocolTypeEnum.IEC103, PortTypeEnum.Ethernet), null),
                new RestrictedConnectionKey(new ConnectionKey(ProtocolTypeEnum.Courier, PortTypeEnum.Serial), new ConnectionKey(ProtocolTypeEnum.IEC103, PortTypeEnum.Ethernet), null),
                new RestrictedConnectionKey(null, null, new ConnectionKey(ProtocolTypeEnum.Courier, PortTypeEnum.Modem)),
                new RestrictedConnectionKey(null, null, new ConnectionKey(ProtocolTypeEnum.IEC103, PortTypeEnum.Modem)),
                new RestrictedConnectionKey(new ConnectionKey(ProtocolTypeEnum.Courier, PortTypeEnum.Serial), null, new ConnectionKey(ProtocolTypeEnum.IEC103, PortTypeEnum.Modem)),
                new RestrictedConnectionKey(null, new ConnectionKey(ProtocolTypeEnum.Courier, PortTypeEnum.Ethernet), new ConnectionKey(ProtocolTypeEnum.IEC103, PortTypeEnum.Modem)),
                new RestrictedConnectionKey(null, new ConnectionKey(ProtocolTypeEnum.IEC103, PortTypeEnum.Ethernet), new ConnectionKey(ProtocolTypeEnum.Courier, PortTypeEnum.Modem)),
                new RestrictedConnectionKey(null, null, null)
            };

            #endregion

            #region Assemble rows.

            // Modbus over serial is NoRestricted in all ten columns, so no listed in-use
            // combination changes its state.
            this.Add(new ConnectionKey(ProtocolTypeEnum.Modbus, PortTypeEnum.Serial), BuildOrderedRow(
                consideringConnections, new ConnectionState[]{
                            ConnectionState.NoRestricted,
					        ConnectionState.NoRestricted,
					        ConnectionState.NoRestricted,
					        ConnectionState.NoRestricted,
					        ConnectionState.NoRestricted,
					        ConnectionState.NoRestricted,
					        ConnectionState.NoRestricted,
					        ConnectionState.NoRestricted,
					        ConnectionState.NoRestricted,
					        ConnectionState.NoRestricted
                }));

            #endregion

            #region Assemble rows.

            // Example: with Courier serial in use (column 0), a new Courier serial connection gets
            // SerialConnIsInUse. With only IEC103 over Ethernet in use (column 2), it gets
            // NoRestricted.
            this.Add(new ConnectionKey(ProtocolTypeEnum.Courier, PortTypeEnum.Serial), BuildOrderedRow(
                consideringConnections, new ConnectionState[]{
                        ConnectionState.SerialConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.NoRestricted,
				        ConnectionState.SerialConnIsInUse,
				        ConnectionState.ModemConnIsInUse,
				        ConnectionState.NoRestricted,
				        ConnectionState.SerialConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.ModemConnIsInUse,
				        ConnectionState.NoRestricted
                    }));

            #endregion

            #region Assemble rows.

            // Example: column 3 (Courier serial plus IEC103 Ethernet in use) gives
            // EthAndSerialConnAreInUse here, and column 8 (IEC103 Ethernet plus Courier modem)
            // gives EthAndModemConnAreInUse.
            this.Add(new ConnectionKey(ProtocolTypeEnum.Courier, PortTypeEnum.Ethernet), BuildOrderedRow(
                consideringConnections, new ConnectionState[]{
                        ConnectionState.SerialConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.EthAndSerialConnAreInUse,
				        ConnectionState.ModemConnIsInUse,
				        ConnectionState.NoRestricted,
				        ConnectionState.SerialConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.EthAndModemConnAreInUse,
				        ConnectionState.NoRestricted
                    }));

            #endregion

            #region Assemble rows.

            // Column 6 (Courier serial plus IEC103 modem) gives SerialAndModemConnAreInUse, the
            // only cell in the table with that state. Either modem column alone (4 or 5) gives
            // ModemConnIsInUse.
            this.Add(new ConnectionKey(ProtocolTypeEnum.Courier, PortTypeEnum.Modem), BuildOrderedRow(
                consideringConnections, new ConnectionState[]{
                        ConnectionState.SerialConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.NoRestricted,
				        ConnectionState.SerialConnIsInUse,
				        ConnectionState.ModemConnIsInUse,
				        ConnectionState.ModemConnIsInUse,
				        ConnectionState.SerialAndModemConnAreInUse,
				        ConnectionState.EthAndModemConnAreInUse,
				        ConnectionState.ModemConnIsInUse,
				        ConnectionState.NoRestricted
                    }));

            #endregion

            #region Assemble rows.

            // The two FTM Courier rows repeat the state arrays of the plain Courier serial and
            // Ethernet rows value for value, so a change to one pair of rows must be copied to the
            // other to keep them alike.
            this.Add(new ConnectionKeyWithFTM(ProtocolTypeEnum.Courier, PortTypeEnum.Serial), BuildOrderedRow(
                consideringConnections, new ConnectionState[]{
                        ConnectionState.SerialConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.NoRestricted,
				        ConnectionState.SerialConnIsInUse,
				        ConnectionState.ModemConnIsInUse,
				        ConnectionState.NoRestricted,
				        ConnectionState.SerialConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.ModemConnIsInUse,
				        ConnectionState.NoRestricted
                    }));

            this.Add(new ConnectionKeyWithFTM(ProtocolTypeEnum.Courier, PortTypeEnum.Ethernet), BuildOrderedRow(
                consideringConnections, new ConnectionState[]{
                        ConnectionState.SerialConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.EthAndSerialConnAreInUse,
				        ConnectionState.ModemConnIsInUse,
				        ConnectionState.NoRestricted,
				        ConnectionState.SerialConnIsInUse,
				        ConnectionState.EthConnIsInUse,
				        ConnectionState.EthAndModemConnAreInUse,
				        ConnectionState.NoRestricted
                    }));

            #endregion

            #region Assemble rows.

            // The Courier-only columns 0, 1 and 4 leave IEC103 serial NoRestricted. Every column
            // holding an IEC103 key (2, 3, 5, 6, 7, 8) restricts it by Ethernet or modem.
            this.Add(new ConnectionKey(ProtocolTypeEnum.IEC103, PortTypeEnum.Serial), BuildOrderedRow(
                consideringConnections, new ConnectionState[]{
                        ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted,
					    ConnectionState.EthConnIsInUse,
					    ConnectionState.EthConnIsInUse,
					    ConnectionState.NoRestricted,
					    ConnectionState.ModemConnIsInUse,
					    ConnectionState.ModemConnIsInUse,
					    ConnectionState.ModemConnIsInUse,
					    ConnectionState.EthConnIsInUse,
					    ConnectionState.NoRestricted
                    }));

            #endregion

            #region Assemble rows.

            // Column 1 (Courier Ethernet alone) already gives EthConnIsInUse here. Column 7
            // (Courier Ethernet plus IEC103 modem) gives EthAndModemConnAreInUse.
            this.Add(new ConnectionKey(ProtocolTypeEnum.IEC103, PortTypeEnum.Ethernet), BuildOrderedRow(
                consideringConnections, new ConnectionState[]{
                        ConnectionState.NoRestricted,
					    ConnectionState.EthConnIsInUse,
					    ConnectionState.EthConnIsInUse,
					    ConnectionState.EthConnIsInUse,
					    ConnectionState.NoRestricted,
					    ConnectionState.ModemConnIsInUse,
					    ConnectionState.ModemConnIsInUse,
					    ConnectionState.EthAndModemConnAreInUse,
					    ConnectionState.EthConnIsInUse,
					    ConnectionState.NoRestricted		
                    }));

            #endregion

            #region Assemble rows.

            // Column 4 (Courier modem alone) gives ModemConnIsInUse. Column 8 (IEC103 Ethernet
            // plus Courier modem) gives EthAndModemConnAreInUse.
            this.Add(new ConnectionKey(ProtocolTypeEnum.IEC103, PortTypeEnum.Modem), BuildOrderedRow(
                consideringConnections, new ConnectionState[]{
                        ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted,
					    ConnectionState.EthConnIsInUse,
					    ConnectionState.EthConnIsInUse,
					    ConnectionState.ModemConnIsInUse,
					    ConnectionState.ModemConnIsInUse,
					    ConnectionState.ModemConnIsInUse,
					    ConnectionState.ModemConnIsInUse,
					    ConnectionState.EthAndModemConnAreInUse,
					    ConnectionState.NoRestricted
                    }));

            #endregion

            #region Assemble rows.

            // The Undefined protocol and port row is NoRestricted in every column.
            this.Add(new ConnectionKey(ProtocolTypeEnum.Undefined, PortTypeEnum.Undefined), BuildOrderedRow(
                consideringConnections, new ConnectionState[]{
                        ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted,
					    ConnectionState.NoRestricted
                    }));

            #endregion
        }

        /// <summary>
        /// Pairs keys and states by index: state i goes with key i. The loop runs over the key
        /// count, so a shorter state array throws IndexOutOfRangeException and extra states are
        /// ignored. Every row here passes ten states for ten keys.
        /// </summary>
        private ConsideredConnectionStates BuildOrderedRow(RestrictedConnectionKey[] nConnectionKeys, ConnectionState[] nConnectionStates)
        {
            ConsideredConnectionStates orderedRow = new ConsideredConnectionStates();

            // Add in exact key order given
            for (int i = 0; i < nConnectionKeys.Length; i++)
            {
                orderedRow.Add(nConnectionKeys[i], nConnectionStates[i]);
            }

            return orderedRow;
        }
    }
}
