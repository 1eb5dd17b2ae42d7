namespace SvSender
{
    /// <summary>
    /// Per-channel ratio for file playback; the defaults of 1.0 and 1.0 with primary scaling leave
    /// values unchanged.
    /// </summary>
    public class CustomPSScaling
    {
        public double Primary { get; set; }
        public double Secondary { get; set; }
        public bool IsPrimaryScaling { get; set; }
        public CustomPSScaling()
        {
            Primary = 1.0;
            Secondary = 1.0;
            IsPrimaryScaling = true;
        }
    }
}
