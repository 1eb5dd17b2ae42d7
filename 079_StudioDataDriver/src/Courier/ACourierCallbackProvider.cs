/*
 * Holds one shared table of native function pointers for six managed callbacks, created on the
 * first read of Instance. The private constructor wraps each Module1 method in its delegate and
 * keeps every delegate alive through a GCHandle. It stores the pointer from
 * Marshal.GetFunctionPointerForDelegate under its ACourierCallbackType key. Callers fetch a raw
 * pointer through the indexer to hand to native code. The handles are freed only by
 * Dispose(false), which calls _Release; Dispose() passes true, so it frees nothing itself.
 */
using System;
using System.Collections.Generic;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;

using Studio.Data.Driver.Courier;

/*--------------------------------------- IMPLEMENTATION ---*/
namespace Studio.Data.Driver.Courier
{
    /// <summary>
    /// Summary description for CourierCallbackProvider.
    /// 
    /// ACourierCallbackProvider implements an instance of a SingleTon (a Creational design pattern: ensures a class
    /// has only one instance, and provides a global point of access to it).
    /// </summary>
    internal class ACourierCallbackProvider : IDisposable
    {
        /// <summary>
        /// Holds one entry per callback type, and Add throws on a duplicate key, so each type is
        /// registered exactly once.
        /// </summary>
        private Dictionary<ACourierCallbackType, IntPtr> callbackFunctions = new Dictionary<ACourierCallbackType, IntPtr>();
        /// <summary>
        /// These handles keep the delegates from being collected. A pointer from
        /// GetFunctionPointerForDelegate is valid only while its delegate is alive.
        /// </summary>
        private GCHandle[] callbackMemoryHandles;

        private unsafe ACourierCallbackProvider()
        {
            List<GCHandle> tmpmemhnd = new List<GCHandle>();

            // Create instances of the delegates
            GetPasswordDelegate d1 = new GetPasswordDelegate(Module1.GetPassword);
            GetUsernameAndPasswordDelegate d2 = new GetUsernameAndPasswordDelegate(Module1.GetUsernameAndPassword);
            PasswordAcceptedDelegate d3 = new PasswordAcceptedDelegate(Module1.PasswordAccepted);
            UsernameAndPasswordAcceptedDelegate d4 = new UsernameAndPasswordAcceptedDelegate(Module1.UsernameAndPasswordAccepted);
            LogSecurityEventDelegate d5 = new LogSecurityEventDelegate(Module1.LogSecurityEvent);
            GetUsernameAndPasswordCSEd3Delegate d6 = new GetUsernameAndPasswordCSEd3Delegate(Module1.GetUsernameAndPasswordCSEd3);

            // Store a GC pin for all the delegates
            tmpmemhnd.Add(GCHandle.Alloc(d1));
            tmpmemhnd.Add(GCHandle.Alloc(d2));
            tmpmemhnd.Add(GCHandle.Alloc(d3));
            tmpmemhnd.Add(GCHandle.Alloc(d4));
            tmpmemhnd.Add(GCHandle.Alloc(d5));
            tmpmemhnd.Add(GCHandle.Alloc(d6));

            // Copy our temp array and store the GCHandles in memory
            this.callbackMemoryHandles = tmpmemhnd.ToArray();

            // Each pointer comes from the same delegate instance that a handle above holds, so the
            // pointer stays tied to a live delegate.
            IntPtr cb1 = Marshal.GetFunctionPointerForDelegate(d1);
            callbackFunctions.Add(ACourierCallbackType.PasswordQuery, cb1);

            IntPtr cb2 = Marshal.GetFunctionPointerForDelegate(d2);
            callbackFunctions.Add(ACourierCallbackType.UsernameAndPasswordQuery, cb2);

            IntPtr cb3 = Marshal.GetFunctionPointerForDelegate(d3);
            callbackFunctions.Add(ACourierCallbackType.PasswordAcceptance, cb3);

            IntPtr cb4 = Marshal.GetFunctionPointerForDelegate(d4);
            callbackFunctions.Add(ACourierCallbackType.UsernameAndPasswordAcceptance, cb4);

            IntPtr cb5 = Marshal.GetFunctionPointerForDelegate(d5);
            callbackFunctions.Add(ACourierCallbackType.Event, cb5);

            IntPtr cb6 = Marshal.GetFunctionPointerForDelegate(d6);
            callbackFunctions.Add(ACourierCallbackType.UsernameAndPasswordCSEd3Query, cb6);
        }

        static private ACourierCallbackProvider instance = null;
        /// <summary>
        /// Created on the first get and then returned on every later call.
        /// </summary>
        static public ACourierCallbackProvider Instance
        {
            get
            {
                if (null == instance)
                {
                    instance = new ACourierCallbackProvider();
                }
                return instance;
            }
        }

        /// <summary>
        /// Returns the stored pointer as void*, and a key that was never registered throws
        /// KeyNotFoundException from the dictionary.
        /// </summary>
        public unsafe void* this[ACourierCallbackType key]
        {
            get
            {
                return this.callbackFunctions[key].ToPointer();
            }
        }

        [HandleProcessCorruptedStateExceptions]
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            if (!disposing)
            {
                this._Release();
            }
        }

        /// Implement IDisposable.
        public void Dispose()
        {
            // Call the overridable method
            // with true to identify this as
            // an explicit, not finalizer-generated,
            // dispose call.
            Dispose(true);

            GC.SuppressFinalize(this);
        }

        private void _Init()
        {
        }

        /// <summary>
        /// Freeing a handle lets its delegate be collected, after which any native pointer handed
        /// out through the indexer must no longer be called.
        /// </summary>
        private void _Release()
        {
            // Free memoryhandles
            foreach (GCHandle memHnd in callbackMemoryHandles)
            {
                memHnd.Free();
            }
        }
    }
}
