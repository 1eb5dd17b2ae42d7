/*
 * One policy-matrix row: maps each combination of active-session keys to the resulting connection
 * state.
 */
using System.Collections.Generic;

namespace Studio.Data.Facade.Connection.Restricted
{
  internal class ConsideredConnectionStates : Dictionary<RestrictedConnectionKey, ConnectionState>
  {
  }
}
