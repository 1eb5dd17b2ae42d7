/*
 * A component holding one character and a fixed width, both set once by the constructor.
 */
namespace DataModel.G5.Mimic
{
    /// <inheritdoc />
    public class SingleCharacter : Component
    {
        public static bool IsSpecial(char ch)
        {
            // Compares the UTF-16 code unit: 'A' (65) is not special.
            return (int)ch > 11799;
        }
        public SingleCharacter(int x, int y, int codepoint, char character, double width) : base(x, y, codepoint)
        {
            Character = character;
            FixedWidth = width;
        }

        public char Character { get; }

        public double FixedWidth { get; }
    }
}
