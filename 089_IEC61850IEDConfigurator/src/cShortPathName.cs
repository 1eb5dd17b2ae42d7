using System.IO;

namespace IEC61850_IED_Configurator
{
    /// <summary>
    /// A long file path shortened for titles and menus: the root, "..." and the last folder and file
    /// name, e.g. "C:\...\Projects\bay1.mcl".
    /// </summary>
    public class cShortPathName
    {
        public const int MAX_LENGTH = 60;

        private readonly string m_Path;

        public cShortPathName(string Path)
        {
            m_Path = Path ?? string.Empty;
            ShortPathName = m_Path;
        }

        public string ShortPathName { get; private set; }

        public void Execute()
        {
            ShortPathName = m_Path;
            if (m_Path.Length <= MAX_LENGTH)
                return;
            char separator = m_Path.IndexOf('\\') >= 0 ? '\\' : Path.DirectorySeparatorChar;
            string[] parts = m_Path.Split(separator);
            if (parts.Length <= 3)
                return;
            ShortPathName = string.Join(separator.ToString(), new[] { parts[0], "...", parts[parts.Length - 2], parts[parts.Length - 1] });
        }
    }
}
