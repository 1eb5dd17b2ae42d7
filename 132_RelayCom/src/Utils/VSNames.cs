namespace RelayCom.Utils
{
    /// <summary>
    /// Database names of numbered views.
    /// </summary>
    public static class VSNames
    {
        public static string VSMimic(int index) => "VS_Mimic" + index;
    }
}
