namespace VelraBex.Common.DataTypes
{
    /// <summary>
    /// A device order code in one common form, whatever its source (file, device, QR code).
    /// </summary>
    public class OrderCodeUnified
    {
        public OrderCodeUnified(string orderCode)
        {
            OrderCode = orderCode?.Trim().ToUpperInvariant();
        }

        public string OrderCode { get; }

        public override bool Equals(object obj) => obj is OrderCodeUnified other && other.OrderCode == OrderCode;

        public override int GetHashCode() => OrderCode?.GetHashCode() ?? 0;

        public override string ToString() => OrderCode;
    }
}
