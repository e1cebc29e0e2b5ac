namespace Rentevan.Common.GateKeeper
{
	/// <summary>
	/// Acquires a read or write lock on a reader/writer lock when created and releases it when disposed.
	/// </summary>
	public sealed class ReaderWriterLockManager : System.IDisposable
	{
		#region Private Member Fields
		
		/// <summary>
		/// The reader/writer lock being managed.
		/// </summary>
		private System.Threading.ReaderWriterLock mReaderWriterLock = null;

        /// <summary>
        /// Holds lock type: Read or Write.
        /// </summary>
        private readonly LockType mLockType;

		/// <summary>
		/// Lock cookie
		/// </summary>
		private System.Threading.LockCookie mLockCookie;

		/// <summary>
		/// Indicate if lock is upgraded or not
		/// </summary>
		private bool mIsUpgradedLock;

        /// <summary>
        /// Indicate if current instance is the owner of the lock
        /// </summary>
        private bool mOwnsLock;

		/// <summary>
		/// Indicates whether this instance has been disposed.
		/// </summary>
		private bool mIsDisposed = false;

		/// <summary>
		/// Synchronization object
		/// </summary>
		private readonly object mLock = new object();

		#endregion Private Member Fields
		
		#region Constructor and Finalizer

		/// <summary>
        /// Initializes a new instance of the <see cref="ReaderWriterLockManager"/> class.
		/// </summary>
        /// <param name="readerWriterLock">The reader/writer lock.</param>
        /// <param name="lockType">Lock type to be acquired.</param>
        /// <param name="timeOut">The time out.</param>
        public ReaderWriterLockManager(System.Threading.ReaderWriterLock readerWriterLock, LockType lockType, int timeOut)
		{
            this.mReaderWriterLock = readerWriterLock;
            mLockType = lockType;

            // The timeout is in milliseconds, and -1 waits without limit.
            AquireLock(timeOut);
		}


        /// <summary>
        /// Aquires the lock
        /// </summary>
        /// <param name="timeOut">Timeout for obtaining the lock</param>
        private void AquireLock(int timeOut)
        {
            // Aquire the lock here
            if (mLockType == LockType.Read)
            {
                // If this thread already holds a reader or writer lock, nothing is acquired and
                // mOwnsLock stays false, so disposing this nested scope leaves the outer hold in
                // place.
                if (!mReaderWriterLock.IsReaderLockHeld && !mReaderWriterLock.IsWriterLockHeld)
                {
                    mReaderWriterLock.AcquireReaderLock(timeOut);
                    // Ownership is set only after the acquire returns. On a timeout the call
                    // throws, and the constructor fails without taking ownership.
                    mOwnsLock = true;
                }
            }
            else if (mLockType == LockType.Write)
            {
                // A writer lock already held by this thread is reused and is not released by this
                // instance.
                if (!mReaderWriterLock.IsWriterLockHeld)
                {
                    if (mReaderWriterLock.IsReaderLockHeld)
                    {
                        // The returned cookie is the only way to restore the earlier read lock.
                        // During the upgrade other writers may get in, so data read under the read
                        // lock may have changed.
                        mLockCookie = mReaderWriterLock.UpgradeToWriterLock(timeOut);
                        mIsUpgradedLock = true;
                        mOwnsLock = true;
                    }
                    else
                    {
                        mReaderWriterLock.AcquireWriterLock(timeOut);
                        mOwnsLock = true;
                    }
                }
            }
            else
            {
                throw new System.NotSupportedException();
            }
        }


	    #endregion Constructor and Finalizer
		
		#region Non Public Methods

        /// <summary>
        /// Releases the lock.
        /// </summary>
        private void ReleaseLock()
        {
            if (mOwnsLock)
            {
                if (mLockType == LockType.Read)
                {
                    // IsReaderLockHeld and IsWriterLockHeld check only the current thread, so a
                    // Dispose on another thread releases nothing.
                    if (mReaderWriterLock.IsReaderLockHeld)
                    {
                        mReaderWriterLock.ReleaseReaderLock();
                    }
                }
                else if (mLockType == LockType.Write)
                {
                    if (mReaderWriterLock.IsWriterLockHeld)
                    {
                        if (mIsUpgradedLock)
                        {
                            // This returns the thread to the read lock it held before. Releasing
                            // here would also drop the caller's outer read lock.
                            mReaderWriterLock.DowngradeFromWriterLock(ref mLockCookie);
                        }
                        else
                        {
                            mReaderWriterLock.ReleaseWriterLock();
                        }
                    }
                }
                else
                {
                    throw new System.NotSupportedException();
                }
                // Cleared so that a second release does nothing.
                mOwnsLock = false;
            }
        }
		
		#endregion Non Public Methods

        #region IDisposable Members

        /// <summary>
        /// Releases all resources used by this object.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Finalizes an instance of the <see cref="ReaderWriterLockManager"/> class.
        /// </summary>
        ~ReaderWriterLockManager()
        {
            // The finalizer passes false and never releases the lock. An instance that is never
            // disposed leaves the lock held.
            Dispose(false);
        }

        /// <summary>
        /// Releases unmanaged and - optionally - managed resources
        /// </summary>
        /// <param name="disposing"><see langword="true"/> to release both managed and unmanaged resources; <see langword="false"/> to release only unmanaged resources.</param>
        private void Dispose(bool disposing)
        {
            lock (mLock)
            {
                if (!mIsDisposed)
                {
                    if (disposing)
                    {
                        // Dispose of the managed objects here
                        if (mReaderWriterLock != null)
                        {
                            // Release the lock here
                            ReleaseLock();

                            // Clear the reference
                            mReaderWriterLock = null;
                        }
                    }
                    mIsDisposed = true;
                }
            }
        }

        #endregion

        #region Public Enums

        /// <summary>
        /// Different types of locks
        /// </summary>
        public enum LockType
        {
            /// <summary>
            /// Read lock
            /// </summary>
            Read = 0,
            /// <summary>
            /// Write lock
            /// </summary>
            Write = 1
        }
        #endregion
    }
}
