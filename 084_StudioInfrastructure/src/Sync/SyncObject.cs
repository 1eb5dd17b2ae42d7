namespace Studio.Infrastructure.Sync
{
    using System;
    using System.Security.AccessControl;
    using System.Security.Principal;
    using System.Threading;

    /// <summary>
    /// Static helpers for named kernel objects shared between processes on the machine; the private
    /// constructor keeps the class from being instantiated.
    /// </summary>
    public sealed class SyncServices
    {
        private SyncServices()
        { }

        /// <summary>
        /// Probes for a named mutex without creating it; any failure to open it, whether it is
        /// absent or access is denied, reports false.
        /// </summary>
        public static bool IsMutextExist(string name)
        {
            bool isExist = false;
            Mutex mtx = null;
            try
            {
                mtx = Mutex.OpenExisting(name);
                isExist = true;
            }
            catch { isExist = false; }
            finally
            {
                if (mtx != null)
                {
                    // The handle was opened only to probe for the mutex, so it is closed at once
                    // so that this check never holds the mutex alive.
                    mtx.Close();
                }
            }
            return isExist;
        }

        /// <summary>
        /// Same probe as IsMutextExist, applied to a named semaphore; it neither creates the
        /// semaphore nor changes its count.
        /// </summary>
        public static bool IsSemaphoreExists(string name)
        {
            bool isExist = false;
            Semaphore semaphore = null;
            try
            {
                semaphore = Semaphore.OpenExisting(name);
                isExist = true;
            }
            catch { isExist = false; }
            finally
            {
                if (semaphore != null)
                {
                    semaphore.Close();
                }
            }
            return isExist;
        }

        /// <summary>
        /// Returns a mutex only when this call created it; if another process already owns the
        /// name, the handle is closed and null is returned.
        /// </summary>
        public static Mutex CreateSingletonMutex(string name)
        {
            bool newlyCreatedMutex= false;
            Mutex mutex = null;
            try
            {              
                // The mutex is not owned initially, so a creator must still call WaitOne before
                // treating it as held.
                mutex = new Mutex(false, name, out newlyCreatedMutex);
            }
            catch (Exception){
                
            }
            finally
            {
                // The flag stays false when the constructor throws, so both the exception path and
                // the already-existing path return null.
                if (!newlyCreatedMutex && mutex != null)
                {
                    mutex.Close();
                    mutex = null;
                }
            }

            return mutex;
        }

        /// <summary>
        /// static Mutex OpenOrCreateMutex(string name)
        /// Allow to obtains the Mutext between several process
        /// With security applied for allows to obtains the Mutex to all users on the machine
        /// </summary>
        /// <param name="name">name of the Mutex</param>
        /// <returns>return the mutex. Null if the Mutex cannot be createed or obtains</returns>
        public static Mutex OpenOrCreateMutex(string name)
        {
            Mutex mutex = null;
            try
            {
                bool bCreateNewMutext;

                // add permissions for allows all system users on can obtains the Mutex
                // get pointer for the 'Everyone' user for add it to access right a array
                MutexAccessRule rule = new MutexAccessRule(
                    new SecurityIdentifier(WellKnownSidType.WorldSid, null),
                    MutexRights.FullControl,
                    AccessControlType.Allow );

                // Create a Mutex specifying above rule
                MutexSecurity mutexSec = new MutexSecurity();
                mutexSec.AddAccessRule(rule);

                // Opens the mutex if the name exists, otherwise creates it with the Everyone rule;
                // which of the two happened is not reported to the caller.
                mutex = new Mutex(
                   false, name,
                   out bCreateNewMutext, mutexSec);
            }
            catch (Exception) {
            }
            return mutex;

        }

        /// <summary>
        /// static Semaphore OpenOrCreateSemaphore( string name, int counter)
        ///  Allow to obtains a Semaphore between several process
        ///  With security applied for allows to obtains the semaphore to all users on the machine
        /// </summary>
        /// <param name="name">name of the Semaphore</param>
        /// <param name="counter">value of the counter</param>
        /// <returns>return the semaphore. Null if the Semaphore cannot be createed or obtains</returns>
        public static Semaphore OpenOrCreateSemaphore(string name, int counter)
        {
            Semaphore semaphore = null;
            try
            {
                bool bCreateNewSemaphore;

                // add permissions for allows all system users on can obtains the Semaphore
                // get pointer for the 'Everyone' user for add it to access right a array
                SemaphoreAccessRule rule = new SemaphoreAccessRule(
                    new SecurityIdentifier(WellKnownSidType.WorldSid, null),
                    SemaphoreRights.FullControl,
                    AccessControlType.Allow);

                // Create a Semaphore specifying above rule
                SemaphoreSecurity semaphoreSec = new SemaphoreSecurity();
                semaphoreSec.AddAccessRule(rule);

                // The initial and maximum counts are both counter, so a new semaphore starts with
                // every slot free; if the semaphore already exists, its current count is kept and
                // counter is ignored.
                semaphore = new Semaphore(counter, counter, name, out bCreateNewSemaphore, semaphoreSec);
            }
            catch(Exception){
            }
            return semaphore;

        }

    }

    /// <summary>
    /// class AppSync
    /// Class for anny solution to sicnhronize application instances (exampe: are there other instances opened of the application....?)
    /// </summary>
    public class AppSync
    {
        /// <summary>
        /// enum SyncOperationStatus 
        /// Enumeration of possible status
        /// </summary>
        protected enum SyncOperationStatus
        {
            sosUnknown,
            sosCriticalSectionUnvailable,     
            sosSemaphoreUnvailable,              
            sosSucccess
        };

        /// <summary>
        /// AppSync()
        /// Constructeur vide
        /// </summary>
        /// <returns></returns>
        public AppSync()
        {
        }

        /// <summary>
        /// SyncOperationStatus PrepareSemaphoreLock(ref Semaphore semaphoreOut, string mutexGuid, string semaphoreGuid, int maxSemaphoresCount)
        /// Function for anny solution to create a mutex and a semaphore (that allows to know application instances on machine),
        /// using a mutex for be sure that only one system process uses the semaphore at the same time (Critical section)
        /// </summary>
        /// <param name="semaphoreOut">semaphore used for counting the number of the applications's instances started on the machines</param>
        /// <param name="mutexGuid">guid for the mutex</param>
        /// <param name="semaphoreGuid">guid for the semaphores</param>
        /// <param name="maxSemaphoresCount">number maximale of instances allowed othe the machine</param>
        /// <returns>variable of type SyncOperationStatus (see enum above)</returns>
        protected SyncOperationStatus PrepareSemaphoreLock(ref Semaphore semaphoreOut, string mutexGuid, string semaphoreGuid, int maxSemaphoresCount)
        {
            // Success stays the default; every failure branch below overwrites it.
            SyncOperationStatus status = SyncOperationStatus.sosSucccess;

            // try to Obtain the Mutex
            Mutex mutex = SyncServices.OpenOrCreateMutex(mutexGuid);
            if (mutex != null)
            {
                // obtainting the semaphore (wiutg if other process use it)
                bool res = true;
                
                try
                {
                    // try lock the mutex
                    //
                    // note: always use TimeSpan.Zero to request a mutex that is not needing synchro with other process
                    // Mutex just synchro multi-app on same machine
                    // Semaphor allows to count application's instances
                    res = mutex.WaitOne(TimeSpan.Zero, false);
                }
                catch (System.Threading.AbandonedMutexException)
                { }

                // if critical section locked
                if (res)
                {
                    // opening or create the semaphore that counts instances of the application coming from the process
                    Semaphore sem = SyncServices.OpenOrCreateSemaphore(semaphoreGuid, maxSemaphoresCount);
                    if (sem != null)
                    {
                        // try lock the semaphore
                        //  1 -> Semaphore is obtained
                        //  0 -> Semaphore is not obtained, the number of instances is already reached
                        
                        // note: always use TimeSpan.Zero to request a semaphore that is not needing synchro with other process
                        bool resSemaphore = true;

                        try
                        {

                            // A zero timeout takes one free slot or fails at once; false means
                            // that maxSemaphoresCount instances already hold a slot.
                            resSemaphore = sem.WaitOne(TimeSpan.Zero, false);
                        }
                        catch (System.Threading.AbandonedMutexException)
                        { }

                        // if the number of instances is already reached (0)   
                        if (resSemaphore == false)
                        {
                            // release the semaphore
                            sem.Close();
                            // Closing the handle does not change the count, because no slot was
                            // taken.
                            status = SyncOperationStatus.sosSemaphoreUnvailable;
                        }
                        else // else if the semaphore is obtained (1)
                        {
                            // the semaphore is allocated to the "semaphorOut" parameter (returned)
                            semaphoreOut = sem;
                        }
                    }
                    else
                    { status = SyncOperationStatus.sosUnknown; }

                    // Unlock the critical section
                    mutex.ReleaseMutex();
                }
                // else if the critical section unvailable
                else
                {
                    // set a status message
                    status = SyncOperationStatus.sosCriticalSectionUnvailable;
                }
                
                // Close / free the Mutex
                mutex.Close();
                // Clearing the reference makes it plain that this handle is not used again.
                mutex = null;
            }
            else
            {
                // Null from OpenOrCreateMutex covers both a failed creation and denied access; the
                // two cannot be told apart here.
                status = SyncOperationStatus.sosUnknown;
            }

            return status;

        }

        /// <summary>
        /// bool CountUsedSemaphores(ref int usedSemaphoresCount, string mutexGuid, string semaphoreGuid, int maxSemaphoresCount)
        /// method for counting the number of instances 
        /// </summary>
        /// <param name="usedSemaphoresCount">return the number of semaphores used the moment of requets</param>
        /// <param name="mutexGuid">guid for the mutex</param>
        /// <param name="semaphoreGuid">guid for the semaphores</param>
        /// <param name="maxSemaphoresCount">number maximale of instances allowed othe the machine</param>
        /// <returns>true is no problem occurst (else false)</returns>
        protected bool CountUsedSemaphores(ref int usedSemaphoresCount, string mutexGuid, string semaphoreGuid, int maxSemaphoresCount)
        {
            // intialisation semaphore 
            Semaphore sem = null;

            // prepare and obtains a semaphore
            SyncOperationStatus status = PrepareSemaphoreLock(ref sem, mutexGuid, semaphoreGuid, maxSemaphoresCount);

            // if the semaphore is allocated
            if (status == SyncOperationStatus.sosSucccess)
            {
                // calcul the number of released semaphores (application without execute the Dispose function)
                // example; MaxSemephores == 10, Instance 2 appliaction is running (the instance 3 is now executed)
                // the instance 2 cannot executed is Dispose function (the process ID is 4565 and this process has been is suspened (breakpoint setted on the application)
                // the semaphore is allocated to the instance 3 => ReleaseSemaphore() return 7
                // applicaction instances semaphore allocated = MaxSemaphores - NumberOfReleasedSemaphore -1
                // => 10 - 7 - 1 = 2 applicaction instances open..... it's correct
                usedSemaphoresCount = maxSemaphoresCount - ReleaseSemaphore(ref sem, maxSemaphoresCount) - 1;
            }

            // return if the semaphore has been allocated
            return (status == SyncOperationStatus.sosSucccess);
        }

        /// <summary>
        /// int ReleaseSemaphore(ref Semaphore semaphore, int maxSemaphoresCount)
        /// Releases the semaphore that has been allocated
        /// and destroyes the memory alllocation if it is not used
        /// </summary>
        /// <param name="semaphore">ses the semaphore that has been Create or Opened and allocated before</param>
        /// <param name="maxSemaphoresCount">number maximale of instances allowed othe the machine</param>
        /// <returns></returns>
        protected int ReleaseSemaphore(ref Semaphore semaphore, int maxSemaphoresCount)
        {    
            // release the semaphore
            int releasedSemaphoresCount = semaphore.Release();

            // if the semaphore (counter c) is not used
            if ((releasedSemaphoresCount + 1) == maxSemaphoresCount)
            {
                // Destroy it
                semaphore.Close();
                // The caller's reference is cleared through ref so that it is not released a
                // second time.
                semaphore = null;
            }          

            // return the semaphore that has ben released by the current application (if other process allocated the semphore also, calculating
            // with this return the number of instances of the Studio application is wrong)
            // Example: MaxSemaphores == 10
            //          Instance01: released semaphores== 0
            //          Instance02: released semaphores== 1
            //          Instance03: released semaphores== 2
            //          Instance04: released semaphores== 3
            //          If instance03 or instance02 go to be closed before instance04, the number of instances (counter) using the semaphore will be bad
            return releasedSemaphoresCount;

        }
    }

    /// <summary>
    /// class Limits
    /// Class that holds the limits of the Studio application instances on the machine
    /// </summary>
    public class Limits
    {
        /// <summary>
        /// Limits()
        /// Constructor
        /// </summary>
        public Limits()
        { }

        /// <summary>
        /// static int s1SInstancesPerMachine
        /// Number max of Studio instances on the current machine
        /// </summary>
        private static int s1SInstancesPerMachine = int.MaxValue;
        
        #region TORVATRAInstancesPerMachine

        /// <summary>
        /// static int torvatraInstancesPerMachine
        /// Number max of TORVATRA instances on the current machine
        /// </summary>
        private static int torvatraInstancesPerMachine = int.MaxValue;

        /// <summary>
        /// static int TORVATRAInstancesPerMachine
        /// getter for the torvatraInstancesPerMachine
        /// </summary>
        public static int TORVATRAInstancesPerMachine
        {
            get
            {
                return torvatraInstancesPerMachine;
            }
        }

        #endregion //TORVATRAInstancesPerMachine

        #region S1SInstancesPerMachine
  
        /// <summary>
        /// static int S1SInstancesPerMachine
        /// getter for the s1SInstancesPerMachine
        /// </summary>
        public static int S1SInstancesPerMachine
        {
            get
            {
                return s1SInstancesPerMachine;
            }
        }

        #endregion //S1SInstancesPerMachine
    }
}
