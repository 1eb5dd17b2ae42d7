using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.Serialization;
using System.Runtime.Versioning;
using System.Security;
using System.Threading;

namespace CrtImplementationDetails
{
    // Utility class for registering domain and process exit events.
    internal class ModuleUninitializer : Stack
    {

        // Registers a handler to be called on domain unload or process exit.
        [SecuritySafeCritical]
        internal void AddHandler(EventHandler handler)
        {
            // Delegates are prepared when they are registered, so they can run during unload
            // without a fresh JIT.
            lock (@lock)
            {
                RuntimeHelpers.PrepareDelegate(handler);
                // Stack order means handlers run in reverse order of registration.
                Push(handler);
            }
        }

        // private constructor for singleton pattern.
        [SecuritySafeCritical]
        private ModuleUninitializer()
        {
            // One handler covers both domain unload and process exit; handlers registered here may
            // therefore run on either event.
            EventHandler uninitHandler = new EventHandler(SingletonDomainUnload);
            AppDomain.CurrentDomain.DomainUnload += uninitHandler;
            AppDomain.CurrentDomain.ProcessExit += uninitHandler;
        }

        // Lock for synchronized access to _ModuleUninitializer.
        private static object @lock = new object();

        // ModuleUninitializer singleton object.
        internal static ModuleUninitializer _ModuleUninitializer;

        // Static constructor for ModuleUninitializer.
        [SecurityCritical]
        static ModuleUninitializer()
        {
            _ModuleUninitializer = new ModuleUninitializer();
        }

        // Unload event handler that invokes all registered handlers.
        [SecurityCritical]
        [PrePrepareMethod]
        private void SingletonDomainUnload(object source,
                                           EventArgs arguments)
        {
            // Holding the lock stops handlers from being added while the stack is being
            // enumerated, which would throw.
            lock (@lock)
            {
                foreach (EventHandler domainUnload in this)
                    domainUnload(source, arguments);
            }
        }

    }; // ModuleUninitializer.

    // This exception is used to signal unsupported use of unloading domains
    // with loaded OpenMP C runtime.
    [Serializable()]
    class OpenMPWithMultipleAppdomainsException : Exception
    {

        // Constructors.
        protected OpenMPWithMultipleAppdomainsException(SerializationInfo info,
                                                        StreamingContext context)
            : base(info, context) { }

        /// <summary>
        /// Public parameterless constructor; the protected one supports serialization.
        /// </summary>
        public OpenMPWithMultipleAppdomainsException() { }

    }; // OpenMPWithMultipleAppdomainsException.

}; // namespace CrtImplementationDetails.
