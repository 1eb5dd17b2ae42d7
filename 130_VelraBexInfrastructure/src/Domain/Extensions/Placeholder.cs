namespace VelraBex.Infrastructure.Domain.Extensions { internal static class Placeholder12359 { } }
