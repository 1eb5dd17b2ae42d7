namespace MelbeZo.Help
{
    public static class HMIHelp
    {
    }
}
