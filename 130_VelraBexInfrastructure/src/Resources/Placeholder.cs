namespace VelraBex.Infrastructure.Resources { internal static class Placeholder21056 { } }
