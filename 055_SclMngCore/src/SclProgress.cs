/*
 * Wraps an optional IProgress sink for the SCL loading pipeline, so callers can report a step, or
 * a step with sub-step detail, without checking for a listener each time. A null sink turns every
 * Update into a no-op. Each call builds a fresh TransformationEngineCreateProgress and passes it
 * straight to Report.
 */
using System;

namespace SclMng.Core
{
    public class SclProgress
    {

        System.IProgress<TransformationEngineCreateProgress> Progress;

        /// <summary>
        /// Private, so instances come only from Create; the sink may be null.
        /// </summary>
        private SclProgress(System.IProgress<TransformationEngineCreateProgress> progress)
        {
            this.Progress = progress;
        }

        public static SclProgress Create(System.IProgress<TransformationEngineCreateProgress> progress)
        {
            return new SclProgress(progress);
        }


        public void Update(TransformationEngineCreateProgress.SclRootStep step)
        {
            if (Progress != null)
            {
                TransformationEngineCreateProgress progressTransformationEngineCreateProgress = TransformationEngineCreateProgress.Create(step);
                Progress.Report(progressTransformationEngineCreateProgress);
            }
        }

        public void Update(TransformationEngineCreateProgress.SclRootStep step, string subStep, int nb, int ix, string parameter)
        {
            if (Progress != null)
            {
                TransformationEngineCreateProgress progressTransformationEngineCreateProgress = TransformationEngineCreateProgress.Create(step, subStep, nb, ix, parameter);
                Progress.Report(progressTransformationEngineCreateProgress);
            }
        }

        static NLog.Logger logger = NLog.LogManager.GetCurrentClassLogger();
    }
}
