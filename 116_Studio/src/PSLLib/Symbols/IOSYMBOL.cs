namespace PSLLib.Symbols
{
  public enum IOSYMBOL
  {
    IOSYMBOLID_UNKNOWN = 0,
    IOSYMBOLID_TEXTBOX = 1,
    IOSYMBOLID_GROUP = 2,
    /// <summary>
    /// Values are grouped by range: below 100 layout items, 100 to 109 primitives, 200 upwards
    /// equation blocks.
    /// </summary>
    IOSYMBOLID_GATTER_AND = 100, // 0x00000064
    IOSYMBOLID_GATTER_OR = 101, // 0x00000065
    IOSYMBOLID_INPUT = 102, // 0x00000066
    IOSYMBOLID_OUTPUT = 103, // 0x00000067
    IOSYMBOLID_LED = 104, // 0x00000068
    IOSYMBOLID_TRIGGER = 105, // 0x00000069
    IOSYMBOLID_CONTACT = 106, // 0x0000006A
    IOSYMBOLID_LINK = 107, // 0x0000006B
    IOSYMBOLID_TIMER = 108, // 0x0000006C
    IOSYMBOLID_FLIP_FLOP = 109, // 0x0000006D
    IOSYMBOLID_1N = 200, // 0x000000C8
    IOSYMBOLID_MN = 201, // 0x000000C9
    IOSYMBOLID_LOGIK = 202, // 0x000000CA
    /// <summary>
    /// Set to 255, the largest value that fits in one byte.
    /// </summary>
    IOSYMBOLID_INVALID = 255, // 0x000000FF
  }
}
