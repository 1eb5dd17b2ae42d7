/*
 * Immutable id and name pair for a category that matrix inputs or outputs belong to.
 */
namespace Lorvenia.SettingConverter.SettingFiles.Matrices
{
    public class GenericMatrixItemsCategory
    {
        public int Id { get; }

        public string Name { get; }

        public GenericMatrixItemsCategory(int id, string name)
        {
            this.Id = id;
            this.Name = name;
        }
    }
}
