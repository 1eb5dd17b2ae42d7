/*
 * Exposes a bit-stream setting as an enum-type setting whose minimum and index strings are built
 * from the cached dpBitStream structure.
 */
using IEC103DotNetDriver.Bridge;
using Studio.Data.Driver;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace IEC103DotNetDriver.File.Iec103.TypedSettings
{
    public class Iec103BitStreamSetting : AIec103Setting
    {
        public override ISetting.tagDataType Type
        {
            get
            {
                return ISetting.tagDataType.tagDataType_Enum;
            }
        }

        public override string MinValue
        {
            get
            {
                // One '1' per bit, so a bitCnt of 4 gives "1111".
                return new string('1', ValueStructCache.dpBitStream.bitCnt);
            }
        }

        public override ReadOnlyCollection<string> IndexStrings
        {
            get
            {
                // Built anew on each read from the first bitCnt entries of bits, one description
                // per bit in bit order.
                var bitDescription = new List<string>();
                var BitStreamStruct = ValueStructCache.dpBitStream;
                for (int i = 0; i < BitStreamStruct.bitCnt; i++)
                {                    
                    bitDescription.Add(new string((BitStreamStruct.bits[i].desc)));
                }
                return bitDescription.AsReadOnly();
            }
        }

        public Iec103BitStreamSetting(Iec103SettingIdByDotNet settingId)
            : base(settingId)
        {
            // Records the value read at construction as the initial value.
            ResetInitialValue();
        }
    }

}
