namespace MelbeZo.Globals
{
    public static class OS
    {
        /// <summary>Lets the window messages waiting in the queue run.</summary>
        public static void ProcessWindowsMsgQueue()
        {
            System.Windows.Forms.Application.DoEvents();
        }
    }
}
