/*
 * Runs a batch of settings converters one after another in a background operation, all writing
 * into one destination folder. Before each run it wires the converter's message, cancellation and
 * progress callbacks to its own and hooks the converter's cancel handler to its cancel event. Each
 * file owns an equal share of 100 percent, which converters advance in fractions. The counts of
 * successes and warnings then set the overall status.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Melrovex.Globalization;

namespace Studio.Data.Facade.Settings.SettingsConvert
{
    public class ConvertDocumentsWorker : BackgroundOperation
    {
        private readonly IEnumerable<ISettingsDocumentsConverter> mConverters;
        private readonly string mDstPath;
        private float mCurrentProgress;
        private float mStep;

        public ConvertDocumentsWorker(IEnumerable<ISettingsDocumentsConverter> converters, string dstPath)
        {
            mConverters = converters;
            mDstPath = dstPath;
        }

        protected override void OnDoWork(DoWorkEventArgs e)
        {
            base.OnDoWork(e);

            // A null or empty list returns here, before any status is assigned by this method.
            if (mConverters == null || mConverters.Count() == 0)
            {
                ChangeMessage(String.Format("{0}.", LanguageResources.GetString("IncorrectInput")));
                return;
            }

            ChangeMessage(String.Format("{0}...", LanguageResources.GetString("SettingsConversionProcessStarted")));
            ChangeMessage(String.Format("{0}: {1}.", LanguageResources.GetString("DestinationFolder"), mDstPath));

            int succeededCount = 0;
            int convertedCount = 0;

            var totalFileCount = mConverters.Count();
            mCurrentProgress = 0;
            // The empty case returned above, so totalFileCount is at least 1; 4 files give a step
            // of 25.
            mStep = 100f/totalFileCount;
            foreach (var converter in mConverters)
            {
                // Returning on cancellation skips the finish message and the status assignment.
                if (Canceled) return;

                converter.SetMessageDelegate(new ChangeMessageDelegate(ChangeMessage));
                converter.SetCancellationDelegate(new CancellationDelegate(Cancel));
                converter.SetIncrementProgressDelegate((IncrementProgressDelegate) IncrementProgress);

                OperationCanceled += converter.CancellationEventHandler;

                if (converter.Convert(mDstPath))
                {
                    if (Canceled) return;

                    // Counts only successful conversions that raised warnings.
                    if (converter.ConversionGeneratedWarnings)
                        ++convertedCount;
                    ++succeededCount;
                }
            }

            // No success gives Error; all succeeded without warnings gives Success; all succeeded
            // with a warning, or only some succeeded, gives SuccessWithWarning. Example: 3 of 4
            // succeed gives SuccessWithWarning.
            ChangeMessage(String.Format("{0}.", LanguageResources.GetString("SettingsConversionProcessFinished")));

            // handle results
            if (succeededCount == 0) Status = BackgroundOperationStatus.Error;
            else if (succeededCount == totalFileCount) Status = convertedCount == 0 ? BackgroundOperationStatus.Success : BackgroundOperationStatus.SuccessWithWarning;
            else Status = BackgroundOperationStatus.SuccessWithWarning;
        }

        /// <summary>
        /// With a step of 25 and divider 4, each call adds 6.25. The total is capped at 100 and
        /// truncated to an int before reporting.
        /// </summary>
        private void IncrementProgress(int divider = 1)
        {
            mCurrentProgress += mStep / divider;
            UpdateProgress(mCurrentProgress);
        }

        private void UpdateProgress(float progress)
        {
            ReportProgress((int)(progress > 100 ? 100 : progress));
        }
    }
}
