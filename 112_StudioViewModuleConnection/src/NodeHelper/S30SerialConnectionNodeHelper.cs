/*
 * Reuses all serial node behavior for elements whose TypeId contains the DataS30SerialConnection
 * type name.
 */
using System;

using Studio.Data.Model.Configuration.Connection;

namespace Studio.View.Module.Connection.NodeHelper
{
    class S30SerialConnectionNodeHelper : SerialConnectionNodeHelper
    {
        public override String CompatibleType { get { return typeof(DataS30SerialConnection).ToString(); } }
    }
}
