// Stand-in for MindFusion.Geometry and MindFusion.Common (parts of the commercial MindFusion Diagramming,
// not served): namespaces the callers import.
namespace MindFusion.Geometry
{
    internal static class GeometryNamespace
    {
    }
}

namespace MindFusion.Common
{
    internal static class CommonNamespace
    {
    }
}
