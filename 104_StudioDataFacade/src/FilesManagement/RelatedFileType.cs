/*
 * Records a related file type together with whether it is required and whether it is the default;
 * the shorter constructors chain to the full one, leaving omitted flags false.
 */
using System.Windows.Forms;
using Studio.Data.Converter;

namespace Studio.Data.Facade.FilesManagement {
  public class RelatedFileType {
    /// <summary>
    /// Set only through a constructor, while both flags stay writable afterwards.
    /// </summary>
    public FileType RelatedType { get; private set; }
    public bool IsRequired { get; set; }
    public bool IsDefault { get; set; }

    public RelatedFileType(FileType relatedType) : this(relatedType, false) { }

    public RelatedFileType(FileType relatedType, bool isRequired) : this(relatedType, isRequired, false) {
    }
    public RelatedFileType(FileType relatedType, bool isRequired, bool isDefault) {
      RelatedType = relatedType;
      IsRequired = isRequired;
      IsDefault = isDefault;
    }

  }
}
