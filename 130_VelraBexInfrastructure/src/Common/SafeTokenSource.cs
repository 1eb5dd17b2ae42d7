using System;
using System.Threading;

namespace VelraBex.Infrastructure.Common
{
    /// <summary>
    /// A cancellation source that can be cancelled or disposed more than once without throwing.
    /// </summary>
    public class SafeTokenSource : IDisposable
    {
        private readonly CancellationTokenSource source = new CancellationTokenSource();
        private bool disposed;

        public CancellationToken Token => source.Token;

        public bool IsCancellationRequested => source.IsCancellationRequested;

        public void Cancel()
        {
            if (!disposed)
            {
                source.Cancel();
            }
        }

        public void Dispose()
        {
            if (!disposed)
            {
                disposed = true;
                source.Dispose();
            }
        }
    }
}
