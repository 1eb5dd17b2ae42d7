using System;
using System.Threading;
using System.Security.AccessControl;
using System.Security.Principal;

namespace TORVATRA.Driver.Common
{
    /// <summary>
    /// A Service class
    /// </summary>
    public sealed class SyncServices
    {
        /// <summary>
        /// The private constructor keeps this static-only helper from being instantiated.
        /// </summary>
        private SyncServices()
        {
        }
        /// <summary>
        /// Checks if the mutex exists.
        /// </summary>
        /// <param name="name">name of the mutex</param>
        /// <returns>Returns <code>true</code> if exists</returns>
        public static bool IsMutextExist(string name)
        {
            // OpenExisting throws when no object of this name exists, so the catch below is the
            // "not found" path.
            bool result = false;
            Mutex mutex = null;
            try
            {
                mutex = Mutex.OpenExisting(name);
                result = true;
            }
            catch
            {
                result = false;
            }
            finally
            {
                // The handle was only opened to test for existence; closing it leaves the named
                // mutex alive while any other holder keeps it open.
                if (mutex != null)
                    mutex.Close();
            }
            return result;
        }

        /// <summary>
        /// Checks if the semaphore exists.
        /// </summary>
        /// <param name="name">name of the semaphore</param>
        /// <returns>Returns <code>true</code> if exists</returns>
        public static bool IsSemaphoreExists(string name)
        {
            bool result = false;
            Semaphore semaphore = null;
            try
            {
                // Any failure, whether missing or denied access, reports false.
                semaphore = Semaphore.OpenExisting(name);
                result = true;
            }
            catch
            {
                result = false;
            }
            finally
            {
                if (semaphore != null)
                    semaphore.Close();
            }
            return result;
        }

        /// <summary>
        /// Creates the mutex.
        /// </summary>
        /// <param name="name">name of the mutex</param>
        /// <returns>Returns <code>Mutex</code> object</returns>
        public static Mutex CreateSingletonMutex(string name)
        {
            bool createdNew = false;
            Mutex mutex = null;
            try
            {
                // initiallyOwned is false, so the caller gets a handle but not ownership and must
                // still call WaitOne.
                mutex = new Mutex(false, name, out createdNew);
            }
            catch (Exception)
            {
            }
            finally
            {
                // Only the first creator keeps a handle; a second caller gets null, which is how a
                // single running instance is detected. If the constructor throws, createdNew stays
                // false and the result is also null.
                if (!createdNew && mutex != null)
                {
                    mutex.Close();
                    mutex = null;
                }
            }
            return mutex;
        }

        /// <summary>
        /// Opens or create the mutex.
        /// </summary>
        /// <param name="name">name of the mutex</param>
        /// <returns>Returns <code>Mutex</code> object</returns>
        public static Mutex OpenOrCreateMutex(string name)
        {
            Mutex mutex = null;
            try
            {
                bool createdNew;
                // Full control for the Everyone group lets processes under other accounts open the
                // same name.
                MutexAccessRule mutexRule = new MutexAccessRule(
                    new SecurityIdentifier(WellKnownSidType.WorldSid, null),
                        MutexRights.FullControl, AccessControlType.Allow);
                MutexSecurity mutexSecurity = new MutexSecurity();
                mutexSecurity.AddAccessRule(mutexRule);
                // Returns null on any failure, so callers must check before waiting on it.
                mutex = new Mutex(false, name, out createdNew, mutexSecurity);
            }
            catch (Exception)
            {
            }
            return mutex;
        }

        /// <summary>
        /// Opens or create the semaphore.
        /// </summary>
        /// <param name="name">name of the semaphore</param>
        /// <param name="counter">maximium counter value</param>
        /// <returns>Returns <code>Semaphore</code> object</returns>
        public static Semaphore OpenOrCreateSemaphore(string name, int counter)
        {
            Semaphore semaphore = null;
            try
            {
                bool createdNew;
                SemaphoreAccessRule mutexRule = new SemaphoreAccessRule(
                    new SecurityIdentifier(WellKnownSidType.WorldSid, null),
                        SemaphoreRights.FullControl, AccessControlType.Allow);
                SemaphoreSecurity mutexSecurity = new SemaphoreSecurity();
                mutexSecurity.AddAccessRule(mutexRule);
                // The initial count equals the maximum, so all slots start free. An existing
                // semaphore keeps its own counts and ignores counter.
                semaphore = new Semaphore(counter, counter, name, out createdNew, mutexSecurity);
            }
            catch (Exception)
            {
            }
            return semaphore;
        }
    }
}
