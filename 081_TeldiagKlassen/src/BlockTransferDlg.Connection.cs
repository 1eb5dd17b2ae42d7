/// <summary>
/// The rest of BlockTransferDlg: it works on the connection handed to it.
/// </summary>
internal partial class BlockTransferDlg
{
	public BlockTransferDlg(KommProzedurType KommProc)
	{
		KommProcPtr = KommProc;
		Schutzgeraet = new SchutzgeraetType();
		NormFcbInfo = new GeraeteType();
		EmpfTeleAuswertung = new TelegrammPruefType();
	}

	/// <summary>
	/// Opens the link anew (a link left open by an earlier read is closed first); 0 when the
	/// device answered.
	/// </summary>
	protected int InitCom()
	{
		KommProcPtr.CloseCom();
		int result = KommProcPtr.SchnittstelleOefnen();
		if (result == 0)
		{
			Geraetename = KommProcPtr.deviceName;
		}
		return result;
	}
}
