namespace Studio.View.Module.Device
{
	/// <summary>
	/// Device operations a dialog hands to its presenter's worker.
	/// </summary>
	public enum Operation
	{
		UploadMenuText
	}
}
