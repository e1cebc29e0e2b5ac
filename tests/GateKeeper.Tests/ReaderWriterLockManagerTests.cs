/*
 * Tests ReaderWriterLockManager, a disposable scope that takes a read or write lock on a
 * ReaderWriterLock with a millisecond timeout and releases it when disposed. Whether a lock is
 * held is read from the lock's own IsWriterLockHeld and IsReaderLockHeld.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Rentevan.Common.GateKeeper;
using Xunit;
using LockType = Rentevan.Common.GateKeeper.ReaderWriterLockManager.LockType;

namespace GateKeeper.Tests
{
    public class ReaderWriterLockManagerTests
    {
        static bool ReaderGetsIn(ReaderWriterLock rwLock)
        {
            // Another thread, since a thread that holds the writer lock may always read.
            return Task.Run(() =>
            {
                try
                {
                    // A read that cannot be had within 100 ms makes the manager throw
                    // ApplicationException, reported here as false.
                    using (new ReaderWriterLockManager(rwLock, LockType.Read, 100)) return true;
                }
                catch (ApplicationException)
                {
                    return false;
                }
            }).Result;
        }

        [Fact]
        public void AWriterExcludesReadersUntilItsScopeEnds()
        {
            var rwLock = new ReaderWriterLock();
            using (new ReaderWriterLockManager(rwLock, LockType.Write, 100))
            {
                Assert.True(rwLock.IsWriterLockHeld);
                Assert.False(ReaderGetsIn(rwLock));
            }
            Assert.False(rwLock.IsWriterLockHeld);
            Assert.True(ReaderGetsIn(rwLock));
        }

        [Fact]
        public void ANestedReadScopeLeavesTheOuterLockHeld()
        {
            var rwLock = new ReaderWriterLock();
            using (new ReaderWriterLockManager(rwLock, LockType.Read, 100))
            {
                // The inner scope releases only its own read, so the outer read is still held.
                using (new ReaderWriterLockManager(rwLock, LockType.Read, 100)) { }
                Assert.True(rwLock.IsReaderLockHeld);
            }
            Assert.False(rwLock.IsReaderLockHeld);
        }
    }
}
