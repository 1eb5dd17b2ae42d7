/*
 * Holds one SCL cell entry: an integer address plus a name and display text, all set by the
 * constructor and changeable through plain properties with no checks.
 */
namespace Studio.Data.Driver.Command.Courier
{
    public class CourierSclItem
    {
        private int address;

        private string name;

        private string text;

        /// <summary>
        /// Stores the arguments as given, so a null name or text is kept as null.
        /// </summary>
        public CourierSclItem(int cellAddress, string cellName, string cellText)
        {
            this.address = cellAddress;
            this.name = cellName;
            this.text = cellText;
        }

        public int Address
        {
            get
            {
                return this.address;
            }
            set
            {
                this.address = value;
            }
        }

        public string Name
        {
            get
            {
                return this.name;
            }
            set
            {
                this.name = value;
            }
        }

        public string Text
        {
            get
            {
                return this.text;
            }
            set
            {
                this.text = value;
            }
        }
    }
}
