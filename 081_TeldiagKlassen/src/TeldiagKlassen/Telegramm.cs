/*
 * Groups private static byte values: four in Telegramm and three in its nested Origin class, whose
 * single instance is created once in a static field.
 */
namespace TeldiagKlassen
{
    namespace Telegramm
    {
        class Telegramm
        {
            public Telegramm() { }

            static byte shortUnitID = 0x10, longUnitID = 0x68, endID = 0x16, shortID = 0xE5;

            class Origin {
                public Origin() { }

                static byte pccom = 20;
                static byte ilsacom = 21;
                static byte mmi = 22;
            }
            static Origin origin = new Origin();
        }
    }
}
