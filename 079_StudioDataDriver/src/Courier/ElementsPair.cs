/*
 * Base class for pairing one element from the reference file with one from the target file.
 * Subclasses expose the two fields as typed properties.
 */
namespace Studio.Data.Driver.Courier
{
    public abstract class ElementsPair
    {
        protected Studio.Data.Driver.ISettingElement referenceElement;
        protected Studio.Data.Driver.ISettingElement targetElement;

        public ElementsPair()
        {
            this.referenceElement = null;
            this.targetElement = null;
        }

        /// <summary>
        /// Returns Complete when both sides are set, otherwise ReferenceOnly if the reference is
        /// set, otherwise TargetOnly if the target is set, and None only when neither is set.
        /// </summary>
        public PairCompleteness IsComplete
        {
            get
            {
                PairCompleteness none = PairCompleteness.None;
                if ((this.referenceElement != null) && (this.targetElement != null))
                {
                    return PairCompleteness.Complete;
                }
                if (this.referenceElement != null)
                {
                    return PairCompleteness.ReferenceOnly;
                }
                if (this.targetElement != null)
                {
                    none = PairCompleteness.TargetOnly;
                }
                return none;
            }
        }

        public enum PairCompleteness
        {
            None,
            ReferenceOnly,
            TargetOnly,
            Complete
        }
    }
}
