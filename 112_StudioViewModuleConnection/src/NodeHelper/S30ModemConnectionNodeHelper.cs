/*
 * Reuses all modem node behavior for elements whose TypeId contains the DataS30ModemConnection
 * type name.
 */
using System;

using Studio.Data.Model.Configuration.Connection;

namespace Studio.View.Module.Connection.NodeHelper
{
    class S30ModemConnectionNodeHelper : ModemConnectionNodeHelper
    {
        public override String CompatibleType { get { return typeof(DataS30ModemConnection).ToString(); } }
    }
}
