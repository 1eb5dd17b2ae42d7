/*
 * Decodes QR codes from camera bitmaps on a background task. Callers enqueue bitmaps, and a
 * consumer loop started by the constructor decodes them in arrival order. It raises an event only
 * for valid codes. The token passed to the constructor governs both enqueueing and the consumer
 * loop.
 */
using DataModel.SmartSetup.QRCode;
using System;
using System.Collections.Concurrent;
using System.Drawing;
using System.Threading;
using System.Threading.Tasks;

namespace VelraBex.Services.Domain
{
    public class SmartSetupCameraReader : IDisposable
    {
        bool disposedValue;
        /// <summary>
        /// Queue shared between callers and the consumer loop; each queued bitmap is disposed here
        /// after decoding.
        /// </summary>
        private BlockingCollection<Bitmap> bitmapsToResolve = new BlockingCollection<Bitmap>();
        private SmartSetupService smartSetupService = new SmartSetupService();

        private readonly CancellationToken cancellationToken;

        public event EventHandler<QRCodeReadResult> OnQrCodeResolved;

        public SmartSetupCameraReader(CancellationToken ct)
        {
            this.cancellationToken = ct;
            _ = Task.Run(async () => await ProcessCodes(), cancellationToken);
        }


        public void AddImageToProcessingQueue(Bitmap bitmap)
        {
            this.bitmapsToResolve.Add(bitmap, cancellationToken);
        }

        private async Task ProcessCodes()
        {
            while (true)
            {
                // Blocks until a bitmap arrives. The enumeration ends once adding is completed and
                // the queue is empty, and it throws when the token is cancelled.
                foreach (var bitmap in this.bitmapsToResolve.GetConsumingEnumerable(cancellationToken))
                {
                    var qrCodeReadResult = this.smartSetupService.DecodeQrCode(bitmap, false);
                    if (qrCodeReadResult.IsQRCodeValid)
                    {
                        // Runs on the background task's thread, not on the thread that enqueued
                        // the bitmap.
                        OnQrCodeResolved?.Invoke(this, qrCodeReadResult);
                    }
                    bitmap.Dispose();
                }


                // Reached only after the enumeration ends; waits 200 ms before entering it again.
                await Task.Delay(200, cancellationToken);
            }
        }

        public void StopProcessing()
        {
            // After this call, AddImageToProcessingQueue throws, and already queued bitmaps are
            // still decoded.
            this.bitmapsToResolve.CompleteAdding();
        }


        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                if (disposing)
                {
                    this.bitmapsToResolve.Dispose();
                    this.bitmapsToResolve = null;
                }
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            // Do not change this code. Put cleanup code in 'Dispose(bool disposing)' method
            Dispose(disposing: true);
            GC.SuppressFinalize(this);
        }
    }
}
