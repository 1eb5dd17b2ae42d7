namespace MelbeZo.Utils
{
    public static class AppAssemblyInfo
    {
    }
}
