using Studio.Data.Facade.FilesManagement.FileExternalEditors;

namespace Studio.Data.Facade.FilesManagement
{
	/// <summary>
	/// Creates the external editor for an editor id: the editors with their own launch rules get
	/// their class, any other id a plain external editor.
	/// </summary>
	internal static class EditorCreator
	{
		public const string EViewEditorId = "EViewEditor";
		public const string Px30DataModelEditorId = "Px30DataModelEditor";

		public static FileExternalEditor CreateExternalEditor(string id, string name, string path, string arguments, bool lockStudio)
		{
			FileExternalEditor editor;
			switch (id)
			{
				case EViewEditorId:
					editor = new EViewEditor(name, path, arguments, lockStudio);
					break;
				case Px30DataModelEditorId:
					editor = new Px30DataModelEditor(name, path, arguments, lockStudio);
					break;
				default:
					editor = new FileExternalEditor(name, path, arguments, lockStudio);
					break;
			}
			editor.IDName = id;
			return editor;
		}
	}
}
