using System.ComponentModel;
using System.IO;
using System.Threading;
using CommonsLib.BackgroundOperation;
using Xunit;

namespace SclMng.Tests
{
    public class BackgroundOperationTests
    {
        private class FailingOperation : BackgroundOperation
        {
            protected override void OnDoWork(DoWorkEventArgs e)
            {
                throw new IOException("The output folder can't be written.");
            }
        }

        [Fact]
        public void AnOperationWhoseWorkThrowsEndsAsFailed()
        {
            using (FailingOperation operation = new FailingOperation())
            {
                operation.RunWorkerAsync();
                for (int i = 0; i < 100 && !operation.IsCompleted; i++)
                    Thread.Sleep(50);

                Assert.True(operation.IsCompleted);
                Assert.False(operation.Succeeded);
                Assert.Equal(BackgroundOperationStatus.Error, operation.Status);
            }
        }
    }
}
