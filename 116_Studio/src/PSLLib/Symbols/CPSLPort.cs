/*
 * Circle port that carries an inverted flag and an output flag; SaveTo writes both after the base
 * data, and LoadFrom reads them back in the same order.
 */
namespace PSLLib.Symbols {
    using MindFusion.Diagramming;
    using System.IO;

    public class CPSLPort : CODCirclePort {
        private bool mIsPortInverted;

        public bool IsOutputPort { get; private set; }

        public CPSLPort(MindFusion.Diagramming.Diagram diag) :base(diag) {
            // Tag points at the port itself.
            this.Tag = this;
        }

        public CPSLPort(MindFusion.Diagramming.Diagram diag, bool isOutputPort)
            : base(diag) {
            this.Tag = this;
            IsOutputPort = isOutputPort;
        }

        public bool IsPortInverted() {
            return mIsPortInverted;
        }

        /// <summary>
        /// Returns true only when the value changes; setting the current value returns false.
        /// </summary>
        public bool SetPortInverted(bool an) {
            if (mIsPortInverted != an) {
                mIsPortInverted = an;
                return true;
            }
            return false;
        }

        protected override void SaveTo(BinaryWriter writer, PersistContext context) {
            base.SaveTo(writer, context);

            writer.Write(this.mIsPortInverted);
            writer.Write(this.IsOutputPort);
        }

        protected override void LoadFrom(BinaryReader reader, PersistContext context) {
            base.LoadFrom(reader, context);

            // Must match SaveTo's order: inverted first, then output.
            this.mIsPortInverted = reader.ReadBoolean();
            this.IsOutputPort = reader.ReadBoolean();
        }
    }
}
