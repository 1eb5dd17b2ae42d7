namespace MelbeZo.Cyber_Security
{
    public class CSCommFacade
    {
    }
}
