namespace VelraBex.Infrastructure.Enums
{
    public enum MatrixType
    {
        Output,
        Block,
        AutoRecloser
    }
}
