namespace P30DModEditor.Properties
{
    /// <summary>
    /// strongly typed access to the menu images (Resources.resx)
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new global::System.Resources.ResourceManager("P30DModEditor.Properties.Resources", typeof(Resources).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap IMGopen { get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("IMGopen"); } }
        internal static global::System.Drawing.Bitmap Save4 { get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Save4"); } }
        internal static global::System.Drawing.Bitmap CloseFolder { get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("CloseFolder"); } }
        internal static global::System.Drawing.Bitmap IMGExit { get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("IMGExit"); } }
        internal static global::System.Drawing.Bitmap OpenBook_01 { get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("OpenBook_01"); } }
    }
}
