namespace VelraBex.Infrastructure.Consts
{
    /// <summary>
    /// Database names of numbered device parameters.
    /// </summary>
    public static class DBNames
    {
        public static string Diagram(int index) => "MimicDiagram" + index;

        public static string MimicView(int index) => "MimicView" + index;

        public static string MimicName(int index) => "MimicName" + index;
    }
}
