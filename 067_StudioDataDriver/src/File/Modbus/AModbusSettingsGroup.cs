/*
 * Groups Modbus settings using the base ASettingsGroup behaviour, with both constructors passing
 * their arguments straight through. The one change is Column, which reports 0 whatever column id
 * the constructor was given, and disposal adds nothing before the base dispose.
 */
using System;
using System.Runtime.ExceptionServices;
using Studio.Data.Library;
namespace Studio.Data.Driver.File.Modbus
{
[Serializable]
    public class AModbusSettingsGroup : ASettingsGroup
    {
        public AModbusSettingsGroup(string name, int fileId, int groupId, int columnId)
            : base(name, fileId, groupId, columnId)
        {

        }
        public AModbusSettingsGroup()
            : base()
        {

        }
        private void ReleaseManagedResources()
        {

        }

        public override int Column
        {
            get { return 0; }
        }        

        [HandleProcessCorruptedStateExceptions]
        protected override void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                try
                {
                    this.ReleaseManagedResources();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                base.Dispose(false);
            }
        }
    }
}
