namespace P30DModEditor
{
    /// <summary>
    /// strongly typed access to the program's texts and icons (P30DMEdt.resx)
    /// </summary>
    internal class P30DMEdt
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                {
                    resourceMan = new global::System.Resources.ResourceManager("P30DModEditor.P30DMEdt", typeof(P30DMEdt).Assembly);
                }
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Icon Pencil_ico
        {
            get { return (global::System.Drawing.Icon)ResourceManager.GetObject("Pencil_ico"); }
        }

        internal static global::System.Drawing.Icon DocumentEdited03_ico
        {
            get { return (global::System.Drawing.Icon)ResourceManager.GetObject("DocumentEdited03_ico"); }
        }

        internal static global::System.Drawing.Icon empty_48x48_ico
        {
            get { return (global::System.Drawing.Icon)ResourceManager.GetObject("empty_48x48_ico"); }
        }
    }
}
