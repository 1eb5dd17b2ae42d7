/*
 * Holds a generic record with three keys and one value, and gives each node level its tree depth,
 * from LD at 1 down to BDA at 5.
 */
namespace FPNDataTypes
{
    internal class cFPNTuple<T1, T2, T3, T4>
    {
        public T1 Key1 { get; set; }
        public T2 Key2 { get; set; }
        public T3 Key3 { get; set; }
        public T4 Value { get; set; }

    }

    public static class FPNNodeLevel
    {
        public static int LD = 1;
        public static int LN = 2;
        public static int DO = 3;
        public static int DA = 4;
        public static int BDA = 5;
    }
}
