using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Studio.Data.Driver.File;
using Xunit;

namespace StudioData.Tests
{
    public class StudioDataDriverTests
    {
        // A driver collection whose first load fails, as when the relay's file can't be read.
        private class Records : ALoadedCollection<ANamedClass>
        {
            private int mLoads;

            protected override bool LoadCollection()
            {
                if (mLoads++ == 0)
                {
                    throw new IOException("file busy");
                }
                Loaded = true;
                return true;
            }
        }

        [Fact]
        public void CollectionLoadsAgainAfterALoadThatFailedOnAnotherThread()
        {
            var records = new Records();
            var first = new Thread(() => Assert.Throws<IOException>(() => records.Load()));
            first.Start();
            first.Join();

            Task<bool> second = Task.Run(() => records.Load());

            Assert.True(second.Wait(5000));
            Assert.True(second.Result);
            Assert.True(records.IsLoaded);
        }
    }
}
