namespace MelbeZo.Globals
{
    /// <summary>The alarm signal names of the alarm list ("ALM_nn_..." in the Language resources), in resource order.</summary>
    public static class ALARM_TXT
    {
        public static string[] ALARM_SIG = new string[0];

        public static void ChangeLanguage()
        {
            System.Collections.Generic.List<string> keys = new System.Collections.Generic.List<string>();
            System.Resources.ResourceSet set = Main.Program.m_ResourceManager.GetResourceSet(System.Globalization.CultureInfo.InvariantCulture, true, true);
            foreach (System.Collections.DictionaryEntry entry in set)
            {
                if (((string)entry.Key).StartsWith("ALM_"))
                {
                    keys.Add((string)entry.Key);
                }
            }
            keys.Sort(System.StringComparer.Ordinal);
            ALARM_SIG = new string[keys.Count];
            for (int i = 0; i < keys.Count; i++)
            {
                ALARM_SIG[i] = MSG.Get(keys[i]);
            }
        }
    }
}
