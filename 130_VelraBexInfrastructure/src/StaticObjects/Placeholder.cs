namespace VelraBex.Infrastructure.StaticObjects { internal static class Placeholder29359 { } }
