/*
 * Lists the menu-text item groups, with None as the zero default.
 */
namespace Studio.View.Module.IEC103.Documents.MenuText.Model
{
  public enum IEC103MenuTextDocumentItemGroup
  {
    None,
    Addresses,
    Units,
    FunctionGroups,
    MenuTree,
    MenuTreeAbbreviations,
    SelectionTables,
  }
}
