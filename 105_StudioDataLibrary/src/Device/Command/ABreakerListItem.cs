using System;
using System.Text;
using Melrovex.Globalization;

namespace Studio.Data.Library.Device.Command
{
    /// <summary>
    /// One breaker entry. Setting Text also derives State from an OPEN or CLOSED marker in the
    /// text.
    /// </summary>
    public class ABreakerListItem
    {
        private string mText;

        #region Properties
        /// <summary>
        /// Display text of the Breaker
        /// </summary>
        public string Text
        {
            get 
            {
                return this.mText; 
            }
            
            set
            {
                // Null or empty input sets empty text but leaves State unchanged.
                if (string.IsNullOrEmpty(value))
                {
                    this.mText = string.Empty;
                    return;
                }

                string text = value.Trim().ToUpperInvariant();
                
                // The search runs on the upper-cased copy, and the cut is made in the trimmed
                // value, so the indexes line up even when the value has leading spaces.
                int startOfOpen = text.IndexOf("OPEN");

                int startOfClosed = text.IndexOf("CLOSED");

                // Modbus command text is never parsed; set Type before Text, or a later change of
                // Type will not re-parse the text.
                if (this.Type == BreakerType.ModbusCommand || (startOfOpen == -1 && startOfClosed == -1))
                {
                    this.mText = value;
                    this.State = BreakerState.Unknown;
                }
                else if (startOfOpen != -1)
                {
                    this.mText = value.Trim().Substring(0, startOfOpen).Trim();
                    this.State = BreakerState.Opened;
                }
                else
                {
                    this.mText = value.Trim().Substring(0, startOfClosed).Trim();
                    this.State = BreakerState.Closed;
                }
                // Only the exact-case word "Breaker" is replaced with its localized form.
                this.mText = this.mText.Replace("Breaker",LanguageResources.GetString("Breaker"));
            }
        }

        /// <summary>
        /// ID of the breaker;
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        ///     Type of breaker: manual or modbus
        /// </summary>
        public BreakerType Type { get; set; }

        /// <summary>
        /// State of the Breaker ON/OFF/Unknown
        /// </summary>
        public BreakerState State { get; private set; }

        public string StateAsString
        {
            get
            {
                switch (this.State)
                {
                    case BreakerState.Opened :
                        return LanguageResources.GetString("BreakerOPEN");
                    case BreakerState.Closed :
                        return LanguageResources.GetString("BreakerCLOSED");
                    default:
                        return LanguageResources.GetString("BreakerNotAvailable");
                }
            }
        }
        # endregion 
        
        public ABreakerListItem()
        {
            this.State = BreakerState.Unknown;
            this.Type = BreakerType.Breaker;
        }
    }
}
