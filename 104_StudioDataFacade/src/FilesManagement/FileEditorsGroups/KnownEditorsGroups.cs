/*
 * Holds the string keys that name each editors group; the fields are static readonly, so their
 * values cannot be reassigned after type initialization.
 */
namespace Studio.Data.Facade.FilesManagement.FileEditorsGroups
{
    public class KnownEditorsGroups
    {
		/// <summary>
		/// Editors that are associated with IfileEditorsGroups
		/// </summary>
        public static readonly string EditorsGroupP740 = "EditorsGroupP740";
        public static readonly string EditorsGroupWaveWin = "EditorsGroupWaveWin";
        public static readonly string EditorsGroupIED61850 = "EditorsGroupIED61850";
     
    }
}
