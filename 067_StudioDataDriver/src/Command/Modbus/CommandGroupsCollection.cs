/*
 * Command groups: each AModbusCommandGroup is a list of AModbusDeviceCommand objects that also
 * carries a name, an index and a size. AModbusCommandGroupsCollection is a plain list of such
 * groups.
 */
using System.Collections.Generic;

namespace Studio.Data.Driver.Command.Modbus
{
    public class AModbusCommandGroup : List<AModbusDeviceCommand>
    {
        private string m_strName;

        /// <summary>
        /// Stored as uint but exposed as int. The unchecked casts round-trip, so setting -1 stores
        /// uint.MaxValue and reads back as -1.
        /// </summary>
        private uint m_Index;

        private uint m_GroupSize;

        #region Public properties

        public string Name
        {
            set
            {
                m_strName = value;
            }

            get
            {
                return m_strName;
            }
        }

        public int Idx
        {
            set
            {
                m_Index = (uint)value;
            }

            get
            {
                return ((int)m_Index);
            }
        }

        /// <summary>
        /// A value set by the caller; it does not track the list's Count.
        /// </summary>
        public int Size
        {
            set
            {
                m_GroupSize = (uint)value;
            }

            get
            {
                return ((int)m_GroupSize);
            }
        }
        #endregion
    }

    public class AModbusCommandGroupsCollection : List<AModbusCommandGroup>
    {
    }
}
