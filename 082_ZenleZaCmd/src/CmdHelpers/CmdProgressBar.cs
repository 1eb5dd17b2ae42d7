/*
 * Draws a one-line console progress indicator that ChangeProgress updates in place. With a maximum
 * it shows a 20-character bar and a percentage; with a maximum of -1 it shows a running count of
 * kilobytes. UpdateProgressBar rewrites only the characters that changed since the last call,
 * which it tracks in currentText.
 */
using System;

namespace ZenleZa.Cmd.CmdHelpers
{
    internal class CmdProgressBar
    {
        private const int PROGRESS_SIZE = 20;

        private int maxProgress;
        private int transferredBytes;
        private int totalTransferredBytes;
        private string currentText = string.Empty;

        private bool done;

        public CmdProgressBar(int maxProgress = 100)
        {
            this.maxProgress = maxProgress;
            this.transferredBytes = this.totalTransferredBytes = 0;
        }

        public void ChangeProgress(int value)
        {
            // Once the maximum has been reached, the bar has already been erased and every later
            // call is ignored.
            if (this.done) return;

            string text = string.Empty;
            if (maxProgress != -1)
            {
                if (value >= this.maxProgress)
                {
                    this.done = true;
                    UpdateProgressBar(string.Empty);
                    return;
                }

                // Example with maxProgress 100 and value 37: the percentage is 37, and the bar
                // length of 7.4 is truncated to 7, giving seven filled cells and thirteen dashes.
                int progressPercentage = (int)(((double)value / (double)this.maxProgress) * 100);
                int barLength = (int)(((double)value / (double)this.maxProgress) * PROGRESS_SIZE);

                text = string.Format("[{0}{1}] {2,3}%",
                new string('█', barLength),
                new string('-', PROGRESS_SIZE - barLength),
                progressPercentage);
            }
            else
            {
                if (value >= 0)
                {
                    // A reading lower than the previous one starts a new segment and the previous
                    // reading becomes the base: after readings of 8000 and then 1000, the text
                    // shows (8000 + 1000) / 1000 = 9 KB. The comma replacement keeps the decimal
                    // separator a dot.
                    if (value < transferredBytes)
                    {
                        totalTransferredBytes = transferredBytes;
                    }
                    transferredBytes = value;
                    text = string.Format("Extracted {0:0.##} KB...", (totalTransferredBytes + value) / 1000.0).Replace(",", ".");
                }
            }

            UpdateProgressBar(text);
        }

        private void UpdateProgressBar(string text)
        {
            // Only the part after the prefix shared with the previous text is rewritten, so the
            // cursor first moves back over the old differing tail.
            int commonPrefixLength = 0;
            int commonLength = Math.Min(currentText.Length, text.Length);
            while (commonPrefixLength < commonLength && text[commonPrefixLength] == currentText[commonPrefixLength])
            {
                commonPrefixLength++;
            }

            Console.SetCursorPosition(Console.CursorLeft - (currentText.Length - commonPrefixLength), Console.CursorTop);
            Console.Write(text.Substring(commonPrefixLength));

            int outputSpacesNeeded = currentText.Length - text.Length;
            if (outputSpacesNeeded > 0)
            {
                Console.Write(new string(' ', outputSpacesNeeded));
                Console.SetCursorPosition(Console.CursorLeft - outputSpacesNeeded, Console.CursorTop);
            }

            currentText = text;
        }
    }
}
