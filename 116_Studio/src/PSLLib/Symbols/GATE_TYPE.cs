/*
 * Enumerates three gate kinds, numbered from 1, so zero matches no member.
 */
namespace PSLLib.Symbols
{
  public enum GATE_TYPE
  {
    AND = 1,
    OR = 2,
    BUFFER = 3,
  }
}
