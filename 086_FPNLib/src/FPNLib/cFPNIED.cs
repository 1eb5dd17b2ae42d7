/*
 * Abstract contract for an IED: build its node tree, switch IED, initialize.
 */
using FPNDataTypes;

namespace FPNLib {
    abstract class cFPNIED {
        public abstract cFPNMapNode CreateLNTree();

        public abstract bool ChangeIED(string ied, ref string error);
        protected abstract void Initialize();
    }
}
