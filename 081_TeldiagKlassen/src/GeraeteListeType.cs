/// <summary>
/// One entry of the known device-type list; SucheMitDateiname fills the file-derived names from a
/// matched entry.
/// </summary>
public class GeraeteListeType
{
	public string Name;

	public string Kennung;

	public string Vdew;

	public string PVdew1;

	public string PVdew2;

	public string PVdew3;

	public string Version;

	public string Dateiname;
	public string SortDateiname;
	public string IntDateiname;
	public string LeisteName;
	public string TabellenName;
	public string BauzustandName;
	public string BinDatenmodellName;
	public string Dateipfad;

	/// <summary>
	/// A selected device is a copy, so filling its names leaves the list entry as it was.
	/// </summary>
	public GeraeteListeType Kopie()
	{
		return (GeraeteListeType)MemberwiseClone();
	}
}
