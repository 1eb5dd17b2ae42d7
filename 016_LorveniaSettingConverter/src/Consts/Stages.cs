/*
 * Fixed progress checkpoints, in percent, for the steps of a conversion and of a report. Each
 * constant marks where its step starts, so a step's share is the next constant minus its own, and
 * the sequence must keep rising to 100.
 */
#region ========================================================================= USING =====================================

#endregion

namespace Lorvenia.SettingConverter.Consts
{
    public static class Stages
    {
        #region CONVERSION SUBPROGRESS PERCENTAGE
        public const int Convert0 = 0;
        /// <summary>
        /// The trailing figure is the gap to the next checkpoint, for example 20 - 5 = 15; the step
        /// from Convert0 is only 5.
        /// </summary>
        public const int Convert1 = 5;        // Subprogress = 15%
        public const int Convert2 = 20;       // Subprogress = 15%
        public const int Convert3 = 35;       // Subprogress = 15%
        public const int Convert4 = 50;       // Subprogress = 15%
        public const int Convert5 = 65;       // Subprogress = 15%
        public const int Convert6 = 80;       // Subprogress = 10%
        public const int Convert7 = 90;       // Subprogress = 10%
        public const int Convert8 = 100;      // Subprogress = 00%
        #endregion

        #region REPORT SUBPROGRESS PERCENTAGE
        /// <summary>
        /// Report0 to Report1 spans 40 points, and each later step spans 30.
        /// </summary>
        public const int Report0 = 0;
        public const int Report1 = 40;        // Subprogress = 30% 
        public const int Report2 = 70;        // Subprogress = 30%
        public const int Report3 = 100;       // Subprogress = 00%
        #endregion
    }
}
