/*
 * Keeps an integer progress value inside a configurable range and raises a progress event only
 * when that value grows. The value comes from one of two sources: a local step counter that
 * SetStep scales linearly into the range, or subscribed child operations whose percentage is
 * rescaled into the same range. Both sources write one shared value field, so together they can
 * only move it forward. Stage events from children are passed on unchanged, and errors are
 * gathered through the inherited error collection.
 */
using System;

using Lorvenia.SettingConverter;
using Lorvenia.SettingConverter.Errors;
using Lorvenia.SettingConverter.Interface.Progress;

namespace Lorvenia.SettingConverter.Progress
{
    public abstract class OperationProgress : ErrorCollection, IOperationProgress
    {
        /// <summary>
        /// value holds the last reported progress; it only rises until SetRange or SetStepCount
        /// resets it to zero.
        /// </summary>
        protected int minimum, maximum, value;
        protected long step, stepCount;

        public event EventHandler<OperationStartedEventArgs> OperationStarted;
        public event EventHandler<OperationStartedEventArgs> OperationStageStarted;
        public event EventHandler<OperationProgressChangedEventArgs> OperationProgressChanged;
        public event EventHandler<OperationCompletedEventArgs> OperationStageCompleted;
        public event EventHandler<OperationCompletedEventArgs> OperationCompleted;

        /// <summary>
        /// Defaults to a 0 to 100 range with a single step, so one PerformStep reaches the maximum.
        /// </summary>
        protected OperationProgress()
        {
            this.minimum = 0;
            this.maximum = 100;
            this.value = 0;
            this.step = 0;
            this.stepCount = 1;
        }

        /// <summary>
        /// Changing the range restarts progress and the step counter, and puts the step count back
        /// to one.
        /// </summary>
        public void SetRange(int minimumValue, int maximumValue)
        {
            this.minimum = minimumValue;
            this.maximum = maximumValue;
            this.value = 0;
            this.step = 0;
            this.stepCount = 1;
        }

        /// <summary>
        /// Keeps the range but restarts the counter; call it before stepping so each step maps to
        /// an equal share of the range.
        /// </summary>
        public void SetStepCount(long stepCountValue)
        {
            this.value = 0;
            this.step = 0;
            this.stepCount = stepCountValue;
        }

        public void SetStep(long stepValue)
        {
            this.step = stepValue;

            if (this.step > this.stepCount)
            {
                this.step = this.stepCount;
            }

            int newValue = this.minimum;

            // A zero or negative step count skips the division and leaves the value at minimum.
            // Clamping above keeps extra steps at maximum. Example: range 0 to 100, stepCount 4
            // and step 3 give 0 + 3 * 100 / 4 = 75, multiplied as long before dividing.
            if (this.stepCount > 0)
            {
                newValue += (int)(this.step * (this.maximum - this.minimum) / this.stepCount);
            }

            // Equal or lower results raise no event, so repeated or backward steps are silent.
            if (newValue > this.value)
            {
                this.value = newValue;
                OnOperationProgressChanged(new OperationProgressChangedEventArgs(this.value));
            }
        }

        public void PerformStep()
        {
            SetStep(this.step + 1);
        }

        /// <summary>
        /// Only stage events and progress are forwarded, not the child's whole-operation start or
        /// completion; detach with UnSubscribe on the same instance.
        /// </summary>
        public void Subscribe(IOperationProgress operationProgress)
        {
            operationProgress.OperationStageStarted += HandleOperationStageStarted;
            operationProgress.OperationStageCompleted += HandleOperationStageCompleted;
            operationProgress.OperationProgressChanged += HandleOperationProgressChanged;
        }

        public void UnSubscribe(IOperationProgress operationProgress)
        {
            operationProgress.OperationStageStarted -= HandleOperationStageStarted;
            operationProgress.OperationStageCompleted -= HandleOperationStageCompleted;
            operationProgress.OperationProgressChanged -= HandleOperationProgressChanged;
        }

        public virtual void OnOperationStarted(OperationStartedEventArgs e)
        {
            OperationStarted?.Invoke(this, e);
        }

        public virtual void OnOperationStageStarted(OperationStartedEventArgs e)
        {
            OperationStageStarted?.Invoke(this, e);
        }

        public virtual void OnOperationProgressChanged(OperationProgressChangedEventArgs e)
        {
            OperationProgressChanged?.Invoke(this, e);
        }

        public virtual void OnOperationStageCompleted(OperationCompletedEventArgs e)
        {
            OperationStageCompleted?.Invoke(this, e);
        }

        public virtual void OnOperationCompleted(OperationCompletedEventArgs e)
        {
            OperationCompleted?.Invoke(this, e);
        }

        protected void HandleOperationStageStarted(object sender, OperationStartedEventArgs e)
        {
            OnOperationStageStarted(e);
        }

        protected void HandleOperationStageCompleted(object sender, OperationCompletedEventArgs e)
        {
            OnOperationStageCompleted(e);
        }

        protected void HandleOperationProgressChanged(object sender, OperationProgressChangedEventArgs e)
        {
            // The child's Progress is read as a percentage and mapped into this range. Example:
            // range 20 to 60 and child progress 50 give 50 * 40 / 100 + 20 = 40, truncated by
            // integer division.
            int newValue = e.Progress * (maximum - minimum) / 100 + minimum;

            if (newValue > this.value)
            {
                this.value = newValue;
                OnOperationProgressChanged(new OperationProgressChangedEventArgs(this.value));
            }
        }
    }
}
