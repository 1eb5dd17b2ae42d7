namespace VelraBex.Tests
{
    /// <summary>
    /// Names the services' module so that this assembly references the services, as the host
    /// program does.
    /// </summary>
    public static class ServicesHost
    {
        public static readonly System.Type Module = typeof(VelraBex.Services.AutofacModule);
    }
}
