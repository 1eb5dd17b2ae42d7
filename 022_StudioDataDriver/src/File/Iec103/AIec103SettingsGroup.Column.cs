namespace Studio.Data.Driver.File.Iec103
{
	public partial class AIec103SettingsGroup
	{
		/// <summary>
		/// The column the group was created for.
		/// </summary>
		public override int Column
		{
			get { return m_iColumnId; }
		}
	}
}
