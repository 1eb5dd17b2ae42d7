/*
 * Defines status bits for a symbol that can be combined. Each member is a distinct power of two.
 */
namespace PSLLib.Symbols
{
  using System;

  [Flags]
  public enum SYMSTATUS
  {
    SYMSTATUS_DEFINED = 1,
    SYMSTATUS_INCLUSTER = 2,
    SYMSTATUS_VALID = 4,
    SYMSTATUS_SELECTED = 8,
    SYMSTATUS_UPDATED = 16,
    /// <summary>
    /// Declared out of numeric order; its bit lies above READONLY's 1024.
    /// </summary>
    SYMSTATUS_ACTIVE_SUBSCRIBE = 2048,
    SYMSTATUS_ACTIVE = 256, // 0x00000100
    SYMSTATUS_BADINPUT = 512, // 0x00000200
    SYMSTATUS_READONLY = 1024, // 0x00000400
    SYMSTATUS_UNINITIALIZED = 32768, // 0x00008000
  }
}
