namespace VelraBex.Infrastructure.Domain.Serial { internal static class Placeholder2223 { } }
