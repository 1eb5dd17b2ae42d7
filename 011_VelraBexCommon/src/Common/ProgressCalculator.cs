namespace VelraBex.Common.Common
{
    /// <summary>
    /// Maps a number of steps onto a percentage range for a progress bar.
    /// </summary>
    public class ProgressCalculator
    {
        private int currentPercent;
        private int currentStep;
        private readonly int stepsCount;
        private readonly int startPercent = 1;
        private readonly int endPercent = 99;
        
        public ProgressCalculator(int stepsCount, int startPercent = 1, int endPercent = 99)
        {
            // An invalid range keeps the defaults 1..99, and a step count of zero or less becomes
            // 100.
            if (startPercent < endPercent && startPercent >= 0 && endPercent <= 100)
            {
                this.startPercent = startPercent;
                this.endPercent = endPercent;
            }

            this.stepsCount = stepsCount > 0 ? stepsCount : 100;
        }

        // percent value to be used in a progress bar
        public int CurrentPercent => currentPercent;

        /// <summary>
        /// Increments the current step
        /// </summary>
        /// <returns> 
        ///     Returns the variable that indicates whether the current step changed the progress bar value. 
        /// If the variable is false, a call to the UpdateProgress(int currentPercent) for the corresponding GUI element is redundant.
        /// </returns>
        public bool IncreaseStep()
        {
            currentStep++;
            // Uses integer division. Example with 3 steps over 1..99: 33, 66, 99.
            int newProgressValue = currentStep * (endPercent - startPercent) / stepsCount + startPercent;
            // When there are more steps than percents, consecutive steps can give the same value,
            // and the method then returns false.
            if (newProgressValue > currentPercent)
            {
                currentPercent = newProgressValue;

                return true;
            }

            return false;
        }
    }
}
