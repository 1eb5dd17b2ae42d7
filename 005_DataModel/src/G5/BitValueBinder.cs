/*
 * Ties one bit of one integer-valued entry of a Parameter to bool properties for data binding. The
 * entry is read by index as a string from the parameter's user or device value, parsed as an int
 * and masked with 1 shifted left by BitIndex. Writing BoolValue clears or sets that bit and stores
 * the result back as the user value. Assigning Parameter subscribes to the parameter's change
 * events, which raise PropertyChanged for ValueDiffers and BoolValue when the watched entry
 * changes. Assign Parameter before reading any value property, and call RemoveEventHandlers to
 * detach.
 */
namespace DataModel.G5
{
    using System.ComponentModel;
    using VelraBex.Common;
    using Newtonsoft.Json;
    using VelraBex.Infrastructure.Enums;

    /// <summary>
    /// Used to bind the bool value of one parameter bit to the "Enable" boolean of an object
    /// </summary>
    public class BitValueBinder : INotifyPropertyChanged, IRemoveEventHandlers
    {
        protected Parameter m_Parameter;
        protected int m_ValueIndex;
        protected int m_BitIndex;

        public BitValueBinder()
        {
        }

        /// <summary>
        /// Goes through the Parameter property rather than the field so the event subscriptions and
        /// the back-reference on the parameter are set up.
        /// </summary>
        public BitValueBinder(Parameter parameter, int valueIndex, int bitIndex)
        {
            this.Parameter = parameter;
            this.m_ValueIndex = valueIndex;
            this.m_BitIndex = bitIndex;
        }

        [JsonIgnore]
        public Parameter Parameter
        {
            get
            {
                return m_Parameter;
            }
            set
            {
                // Assigning the same instance again returns here, so the handlers are not
                // subscribed twice.
                if (m_Parameter == value) return;
                // Unhooks the previous parameter so it stops notifying this binder.
                if (m_Parameter != null)
                {
                    m_Parameter.OnDeviceValueChanged -= OnDeviceValueChanged;
                    m_Parameter.OnUserValueChanged -= OnUserValueChanged;
                }
                m_Parameter = value;
                // A null parameter leaves the binder with no subscriptions and no back-reference.
                if (m_Parameter == null) return;
                m_Parameter.OnDeviceValueChanged += OnDeviceValueChanged;
                m_Parameter.OnUserValueChanged += OnUserValueChanged;
                // Stores this binder on the parameter as a back-reference.
                m_Parameter.BitValueBinder = this;
            }
        }

        /// <summary>
        /// Changing the index raises no PropertyChanged, so bound views refresh only on the next
        /// parameter event or BoolValue write.
        /// </summary>
        public int ValueIndex
        {
            get { return this.m_ValueIndex; }
            set { this.m_ValueIndex = value; }
        }

        public int BitIndex
        {
            get { return this.m_BitIndex; }
            set { this.m_BitIndex = value; }
        }

        protected void OnDeviceValueChanged(Parameter sender, int index, string value)
        {
            // A negative index is treated as a change that may touch this entry, so it refreshes
            // too.
            if (index < 0 || index == m_ValueIndex)
            {
                NotifyPropertyChanged("ValueDiffers");
                NotifyPropertyChanged("BoolValue");
            }
        }

        protected void OnUserValueChanged(Parameter sender, int index, string value)
        {
            if (index < 0 || index == m_ValueIndex)
            {
                NotifyPropertyChanged("ValueDiffers");
                NotifyPropertyChanged("BoolValue");
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        protected void NotifyPropertyChanged(string name)
        {
            if (PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(name));
            }
        }

        /// <summary>
        /// Compares only the chosen bit. For example, user "5", device "7" and bit 1 give 5&amp;2=0
        /// against 7&amp;2=2, so the result is true. Differences in other bits are ignored.
        /// </summary>
        public bool ValueDiffers
        {
            get
            {
                string userValue = m_Parameter.GetUserValue(m_ValueIndex);
                string deviceValue = m_Parameter.GetDeviceValue(m_ValueIndex);

                int user = 0;
                int device = 0;

                // An unparseable value is logged and reported as no difference.
                if (!int.TryParse(userValue, out user))
                {
                    EPLogger.Current.Warn(LogPrefix.MODEL, "BitValueBinder.ValueDiffers  E 119  int.TryParse(" + userValue + ")");
                    return false;
                }

                if (!int.TryParse(deviceValue, out device))
                {
                    EPLogger.Current.Warn(LogPrefix.MODEL, "BitValueBinder.ValueDiffers  E 129  int.TryParse(" + deviceValue + ")");
                    return false;
                }

                user &= 1 << m_BitIndex;
                device &= 1 << m_BitIndex;

                return (user != device);
            }
        }

        [JsonIgnore]
        public bool BoolValue
        {
            get
            {
                string value = m_Parameter.GetUserValue(m_ValueIndex);

                int intValue = 0;
                if (!int.TryParse(value, out intValue))
                {
                    EPLogger.Current.Warn(LogPrefix.MODEL, "BitValueBinder.BoolValue  E 159  int.TryParse(" + value + ")");
                    return false;
                }

                // For example, "5" with bit 2 gives 5&4=4, so the result is true.
                return ((intValue & (1 << m_BitIndex)) != 0);
            }
            set
            {
                string inputValue = m_Parameter.GetUserValue(m_ValueIndex);

                int intValue = 0;
                if (!int.TryParse(inputValue, out intValue))
                {
                    EPLogger.Current.Warn(LogPrefix.MODEL, "BitValueBinder.BoolValue  E 176  int.TryParse(" + inputValue + ")", null, value);
                    return;
                }

                // Clears the bit, then sets it only for true. For example, "5", bit 1 and true
                // give 5&~2=5, then 5|2=7, which is stored as "7".
                intValue &= ~(1 << m_BitIndex);
                if (value) intValue |= 1 << m_BitIndex;

                inputValue = intValue.ToString();
                // Notifications are raised only when SetUserValue returns true.
                if (m_Parameter.SetUserValue(m_ValueIndex, inputValue))
                {
                    NotifyPropertyChanged("ValueDiffers");
                    NotifyPropertyChanged("BoolValue");
                }
            }
        }

        /// <summary>
        /// Applies the same bit test to the device value. It is read-only, and this class never
        /// raises PropertyChanged for it.
        /// </summary>
        public bool BoolDeviceValue
        {
            get
            {
                string value = m_Parameter.GetDeviceValue(m_ValueIndex);

                int intValue = 0;
                if (!int.TryParse(value, out intValue))
                {
                    EPLogger.Current.Warn(LogPrefix.MODEL, "BitValueBinder.BoolDeviceValue  E 159  int.TryParse(" + value + ")");
                    return false;
                }

                return ((intValue & (1 << m_BitIndex)) != 0);
            }
        }

        /// <summary>
        /// Detaches the handlers but keeps the Parameter reference and its back-reference.
        /// </summary>
        public void RemoveEventHandlers()
        {
            if (this.Parameter == null) return;
            this.Parameter.OnDeviceValueChanged -= OnDeviceValueChanged;
            this.Parameter.OnUserValueChanged -= OnUserValueChanged;
        }
    }
}
