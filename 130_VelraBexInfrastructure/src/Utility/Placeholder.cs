namespace VelraBex.Infrastructure.Utility { internal static class Placeholder26274 { } }
