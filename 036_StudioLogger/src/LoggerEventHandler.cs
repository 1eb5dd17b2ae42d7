using System;
using System.Threading;
using System.Collections;
using log4net;

namespace Studio.Logger
{
	/// <summary>
	/// Log4Net event handler that uses background thread for logging
	/// </summary>
	class LoggerEventHandler<T>: IDisposable 
	{
        #region [db] Construction / Disposal

        /// <summary>
		/// Constructor
		/// </summary>
		/// <param name="logger">Wrapped Log4Net logger</param>
		public LoggerEventHandler(ILog logger)
		{
			mLogger = logger;
			// queue is a producer/consumer structure
			mQueue = Queue.Synchronized(new Queue(1000));
            // The dispatcher thread starts immediately. It is a foreground thread, so it keeps the
            // process alive until Shutdown ends its loop.
            Start();
		}

        /// <summary>
        /// Start logger
        /// </summary>
        public void Start()
		{
			// A second Start while alive is ignored, so at most one dispatcher thread runs.
			if (mAlive)
			{
				return;
			}

			mAlive = true;

			// start background thread
			mDispatch = new Thread(new ThreadStart(DispatchMessages));
			mDispatch.Start();
		}

		/// <summary>
		/// Shutdown logger
		/// </summary>
		public void Shutdown()
		{
			// run when logger exits. no messages can be logged after this.
			if (!mAlive)
			{
				return;
			}
			
			// The flag is cleared before pulsing so the woken dispatcher leaves its wait loop and
			// drains what remains.
			mAlive = false;
			Monitor.Enter(mQueue);
			Monitor.PulseAll(mQueue);
			Monitor.Exit(mQueue);
		}

		/// <summary>
		/// Abort logger
		/// </summary>
		public void Abort()
		{
			// run when logger exits and messages are still in the queue
			if (!mAlive)
			{
				return;
			}
			
			mAlive = false;
			// Unlike Shutdown, this kills the thread without draining, so queued events are lost.
			mDispatch.Abort();
		}

		/// <summary>
		/// Dispose the object.  
		/// </summary>
		public void Dispose()
		{
			// Dispose only requests a stop. It does not wait for the dispatcher to finish the
			// remaining events.
			Shutdown();
		}

		#endregion Construction / Disposal



		#region [db] Main logic

		/// <summary>
		/// Message dispatcher
		/// </summary>
		private void DispatchMessages()
		{
			// run until shutdown is requested
			while (mAlive)
			{
				// Dequeue happens outside the monitor. The Synchronized wrapper makes each Count
				// and Dequeue call atomic on its own.
				while ((mQueue.Count > 0) && (mAlive))
				{
					InternalLog((T)mQueue.Dequeue());
				}

				// wait here for more input. this is more efficient than sleeping.
				if ((mAlive) && (mQueue.Count == 0))
				{
					// lock the queue so only one thread can access it
					Monitor.Enter(mQueue);
					// The count is checked again under the lock so a pulse sent between the outer
					// check and Wait is not missed.
					if ((mAlive) && (mQueue.Count == 0))
					{
						Monitor.Wait(mQueue);
					}
					Monitor.Exit(mQueue);
				}
			} // while (mAlive)

			// no more input. stop the thread.
			while (mQueue.Count > 0)
			{
				// After shutdown is requested, everything still queued is written before the
				// thread ends.
				InternalLog((T)mQueue.Dequeue());
			}

			// just in case ... ensure the flag is set correctly
			Shutdown();

			// allow GC to cleanup
			mDispatch = null;
		}

		/// <summary>
		/// Log event to dispatcher
		/// </summary>
		/// <param name="logObject">Event for logging</param>
		public void Log(T logObject)
		{
			// Events logged after Shutdown are dropped instead of queued.
			if (!mAlive)
			{
				return;
			}

			// add the object to the queue
			mQueue.Enqueue(logObject);

			// signal that new input is available
			Monitor.Enter(mQueue);
			// Pulsing needs the monitor held, so the lock is taken just for the signal.
			Monitor.PulseAll(mQueue);
			Monitor.Exit(mQueue);
		}

		private void InternalLog(T logObject)
		{
			// The object goes to log4net as the message object. EventFileAppender relies on it
			// being a SecurityEvent.
			mLogger.Info(logObject);
		}

		#endregion Main logic

		#region [db] Internals

		// Enabled/Disabled
		private bool mAlive;

		// Collection of log messages
		private Queue mQueue;

		// Logging thread
		private Thread mDispatch;

		// Wrapped Log4Net logger
		private ILog mLogger;

		#endregion
	}
}
