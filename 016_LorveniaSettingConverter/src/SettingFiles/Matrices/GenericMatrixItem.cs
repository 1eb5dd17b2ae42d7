/*
 * Immutable description of one matrix input or output: its id, its category id, its display name
 * and whether it is convertible.
 */
namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public class GenericMatrixItem
    {
        public int Id { get; }

        public int GroupId { get; }

        public string Name { get; }

        public bool Convertible { get; }

        public GenericMatrixItem(int id, int groupId, string name, bool convertible)
        {
            this.Id = id;
            this.GroupId = groupId;
            this.Name = name;
            this.Convertible = convertible;
        }
    }
}
