/// <summary>
/// The rest of SchutzgeraetType: the search by the name and version the device reports.
/// </summary>
public partial class SchutzgeraetType
{
	/// <summary>
	/// Selects the device with this name; with a device list loaded it must be in the list (-1 when
	/// not), without one the device stands as reported. The version is taken over as the device's.
	/// </summary>
	public unsafe int SucheMitGeraetename(string Geraetename, sbyte* Geraeteversion)
	{
		if (Schutzgeraet == null)
		{
			Schutzgeraet = new GeraeteListeType();
		}
		Schutzgeraet.Name = Geraetename;
		if (ListeAllocStatus != 0 && SucheGeraetMitName() < 0)
		{
			return -1;
		}
		Schutzgeraet.Version = new string(Geraeteversion);
		return 0;
	}
}
