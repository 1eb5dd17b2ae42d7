using System;

namespace Studio.View.Controls
{
    /// <summary>
    /// The text a search box searches for.
    /// </summary>
    public class SearchEventArgs : EventArgs
    {
        public SearchEventArgs(string content)
        {
            Content = content;
        }

        public string Content { get; private set; }
    }
}
