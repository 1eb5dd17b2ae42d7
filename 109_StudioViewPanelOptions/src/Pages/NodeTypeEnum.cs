/*
 * Node kinds: protocol and file-type nodes, plus related-editor and related-file-type nodes in
 * plural and singular forms.
 */
namespace Studio.View.Panel.Options.Pages
{
    public enum NodeTypeEnum
    {
        ProtocolNode,
        FileTypeNode,

        RelatedEditorsNode,
        RelatedEditorNode,
        RelatedFileTypesNode,
        RelatedFileTypeNode,
    }
}
