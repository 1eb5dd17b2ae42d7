/*
 * Serves a fixed table of 375 strings, each kept as a run of UTF-8 bytes inside one shared byte
 * array and decoded only the first time it is requested. Each public accessor N reads slot N of
 * the Entries cache and, if that slot is still null, calls DecodeString with index N, a byte
 * offset and a byte length. DecodeString decodes that slice, stores the result in the same slot
 * and returns it, so later calls for that index skip decoding. The slices sit back to back: entry
 * 0 starts at byte 0, each later offset equals the previous offset plus its length, and entry 374
 * ends at byte 10346. Both static arrays must be assigned before the first accessor runs.
 */
using System.Text;
using System.Resources;

namespace App.Resources
{
    sealed internal partial class StringDecoder
    {
        /// <summary>
        /// Holds the UTF-8 bytes of every entry, one after another. It must hold at least 10346
        /// bytes, because the last accessor reads 28 bytes starting at 10318. If the array is
        /// shorter, GetString throws ArgumentOutOfRangeException for each slice that runs past its
        /// end, while earlier slices still decode. If the field is null when an entry that is not
        /// yet cached is requested, GetString throws ArgumentNullException.
        /// </summary>
        internal static byte[] EncodedBytes;
        /// <summary>
        /// Per-index cache of decoded strings, where a null element means the entry has not been
        /// decoded yet. It must be non-null and have at least 375 elements (indexes 0 through 374)
        /// before any accessor is called. A null array throws NullReferenceException on the first
        /// read, and a shorter array throws IndexOutOfRangeException for the indexes past its end.
        /// This class never clears a filled slot, so each entry is decoded once unless two threads
        /// reach an empty slot at the same time.
        /// </summary>
        internal static string[] Entries;

        /// <summary>
        /// Decodes bytes offset through offset + length - 1 of EncodedBytes, then caches the text
        /// in Entries[index]. Offset and length count bytes, not characters, so a slice holding
        /// multi-byte UTF-8 sequences yields fewer characters than its length. Every accessor
        /// passes the same index it checked, which keeps each slot tied to its own slice. A
        /// mismatched index would store the text under another slot, and that slot's accessor would
        /// then return it without decoding.
        /// </summary>
        static string DecodeString(int index, int offset, int length)
        {
            // Decoding runs before the store. If GetString throws because the array is null or the
            // slice runs past its end, the slot stays null and the next call tries to decode again
            // instead of caching a failure. Encoding.UTF8 replaces invalid byte sequences with
            // U+FFFD rather than throwing, so malformed bytes still produce a string, and that
            // string is cached.
            string value = Encoding.UTF8.GetString(EncodedBytes, offset, length);
            // This write turns each accessor's null check into a cache hit on later calls. There
            // is no lock. Two threads that both find the slot null will both decode and both write
            // strings of equal content. The last write is the one that stays in the slot.
            Entries[index] = value;
            // Returns the instance it just stored, so the first caller and later cached callers
            // see equal text. Only the race described above can give two callers different
            // instances with the same content.
            return value;
        }
        /// <summary>
        /// Returns entry 0. The same pattern repeats for every index below, and only the three
        /// numbers passed to DecodeString change.
        /// </summary>
        public static string DecodedString0()
        {
            // The ?? operator returns the cached string when the slot is non-null and evaluates
            // the DecodeString call only on a miss. Slice 0 covers bytes 0 to 39 (offset 0, length
            // 40), which is why entry 1 starts at byte 40.
            return Entries[0] ?? DecodeString(0, 0, 40);
        }

        public static string DecodedString1()
        {
            // Offset 40 is 0 + 40, right after entry 0. This slice covers bytes 40 to 52, so entry
            // 2 starts at 53.
            return Entries[1] ?? DecodeString(1, 40, 13);
        }

        public static string DecodedString2()
        {
            // Entry 2 reads 8 bytes from 53, and 53 + 8 = 61 gives the start of entry 3.
            return Entries[2] ?? DecodeString(2, 53, 8);
        }

        public static string DecodedString3()
        {
            // An 80-byte slice, bytes 61 through 140. Entry 4 therefore begins at 141, not at 61 +
            // 79.
            return Entries[3] ?? DecodeString(3, 61, 80);
        }

        public static string DecodedString4()
        {
            // The offsets are absolute positions written into each call, not computed from the
            // previous entry. Changing this length of 43 would not move entry 5, which still reads
            // from 184.
            return Entries[4] ?? DecodeString(4, 141, 43);
        }

        public static string DecodedString5()
        {
            // 184 + 55 = 239, the offset entry 6 uses. Each pair of neighbouring calls follows
            // this sum.
            return Entries[5] ?? DecodeString(5, 184, 55);
        }

        public static string DecodedString6()
        {
            return Entries[6] ?? DecodeString(6, 239, 20);
        }

        public static string DecodedString7()
        {
            return Entries[7] ?? DecodeString(7, 259, 19);
        }

        public static string DecodedString8()
        {
            // Bytes 278 through 295. With 18 bytes of pure ASCII the string has 18 characters;
            // multi-byte sequences in the slice would give fewer.
            return Entries[8] ?? DecodeString(8, 278, 18);
        }

        public static string DecodedString9()
        {
            return Entries[9] ?? DecodeString(9, 296, 17);
        }

        public static string DecodedString10()
        {
            // Slot 10 and the slice at 313 are tied only by this call. The cache index and the
            // byte position are separate numbers and grow at different rates.
            return Entries[10] ?? DecodeString(10, 313, 34);
        }

        public static string DecodedString11()
        {
            return Entries[11] ?? DecodeString(11, 347, 12);
        }

        public static string DecodedString12()
        {
            return Entries[12] ?? DecodeString(12, 359, 8);
        }

        public static string DecodedString13()
        {
            return Entries[13] ?? DecodeString(13, 367, 9);
        }

        public static string DecodedString14()
        {
            return Entries[14] ?? DecodeString(14, 376, 29);
        }

        public static string DecodedString15()
        {
            return Entries[15] ?? DecodeString(15, 405, 8);
        }

        public static string DecodedString16()
        {
            // A 4-byte slice from 413 to 416. Four bytes can decode to anything from one character
            // (a single four-byte UTF-8 sequence) to four ASCII characters.
            return Entries[16] ?? DecodeString(16, 413, 4);
        }

        public static string DecodedString17()
        {
            return Entries[17] ?? DecodeString(17, 417, 17);
        }

        public static string DecodedString18()
        {
            return Entries[18] ?? DecodeString(18, 434, 13);
        }

        public static string DecodedString19()
        {
            return Entries[19] ?? DecodeString(19, 447, 12);
        }

        public static string DecodedString20()
        {
            return Entries[20] ?? DecodeString(20, 459, 16);
        }

        public static string DecodedString21()
        {
            // One of the shortest multi-byte slices: 3 bytes at 475 to 477, then entry 22 starts
            // at 478.
            return Entries[21] ?? DecodeString(21, 475, 3);
        }

        public static string DecodedString22()
        {
            return Entries[22] ?? DecodeString(22, 478, 4);
        }

        public static string DecodedString23()
        {
            return Entries[23] ?? DecodeString(23, 482, 5);
        }

        public static string DecodedString24()
        {
            return Entries[24] ?? DecodeString(24, 487, 7);
        }

        public static string DecodedString25()
        {
            return Entries[25] ?? DecodeString(25, 494, 3);
        }

        public static string DecodedString26()
        {
            return Entries[26] ?? DecodeString(26, 497, 4);
        }

        public static string DecodedString27()
        {
            return Entries[27] ?? DecodeString(27, 501, 3);
        }

        public static string DecodedString28()
        {
            return Entries[28] ?? DecodeString(28, 504, 7);
        }

        public static string DecodedString29()
        {
            return Entries[29] ?? DecodeString(29, 511, 12);
        }

        public static string DecodedString30()
        {
            return Entries[30] ?? DecodeString(30, 523, 17);
        }

        public static string DecodedString31()
        {
            return Entries[31] ?? DecodeString(31, 540, 14);
        }

        public static string DecodedString32()
        {
            return Entries[32] ?? DecodeString(32, 554, 11);
        }

        public static string DecodedString33()
        {
            return Entries[33] ?? DecodeString(33, 565, 16);
        }

        public static string DecodedString34()
        {
            return Entries[34] ?? DecodeString(34, 581, 14);
        }

        public static string DecodedString35()
        {
            return Entries[35] ?? DecodeString(35, 595, 10);
        }

        public static string DecodedString36()
        {
            // 605 + 22 = 627, where entry 37 begins.
            return Entries[36] ?? DecodeString(36, 605, 22);
        }

        public static string DecodedString37()
        {
            return Entries[37] ?? DecodeString(37, 627, 6);
        }

        public static string DecodedString38()
        {
            return Entries[38] ?? DecodeString(38, 633, 8);
        }

        public static string DecodedString39()
        {
            return Entries[39] ?? DecodeString(39, 641, 9);
        }

        public static string DecodedString40()
        {
            return Entries[40] ?? DecodeString(40, 650, 8);
        }

        public static string DecodedString41()
        {
            return Entries[41] ?? DecodeString(41, 658, 13);
        }

        public static string DecodedString42()
        {
            return Entries[42] ?? DecodeString(42, 671, 14);
        }

        public static string DecodedString43()
        {
            return Entries[43] ?? DecodeString(43, 685, 11);
        }

        public static string DecodedString44()
        {
            return Entries[44] ?? DecodeString(44, 696, 11);
        }

        public static string DecodedString45()
        {
            return Entries[45] ?? DecodeString(45, 707, 18);
        }

        public static string DecodedString46()
        {
            return Entries[46] ?? DecodeString(46, 725, 20);
        }

        public static string DecodedString47()
        {
            return Entries[47] ?? DecodeString(47, 745, 12);
        }

        public static string DecodedString48()
        {
            return Entries[48] ?? DecodeString(48, 757, 14);
        }

        public static string DecodedString49()
        {
            // An 80-byte slice, bytes 771 through 850. It is as long as entry 3 but sits at a
            // different offset, so the two never overlap.
            return Entries[49] ?? DecodeString(49, 771, 80);
        }

        public static string DecodedString50()
        {
            return Entries[50] ?? DecodeString(50, 851, 5);
        }

        public static string DecodedString51()
        {
            // A single byte at 856. If that byte is below 0x80 it decodes to one character. A lone
            // lead or continuation byte decodes to U+FFFD, which is still cached like any other
            // result.
            return Entries[51] ?? DecodeString(51, 856, 1);
        }

        public static string DecodedString52()
        {
            // Entry 51 used only byte 856, so this slice begins at 857 and covers 25 bytes, up to
            // 881.
            return Entries[52] ?? DecodeString(52, 857, 25);
        }

        public static string DecodedString53()
        {
            return Entries[53] ?? DecodeString(53, 882, 11);
        }

        public static string DecodedString54()
        {
            return Entries[54] ?? DecodeString(54, 893, 19);
        }

        public static string DecodedString55()
        {
            return Entries[55] ?? DecodeString(55, 912, 32);
        }

        public static string DecodedString56()
        {
            return Entries[56] ?? DecodeString(56, 944, 24);
        }

        public static string DecodedString57()
        {
            return Entries[57] ?? DecodeString(57, 968, 20);
        }

        public static string DecodedString58()
        {
            return Entries[58] ?? DecodeString(58, 988, 29);
        }

        public static string DecodedString59()
        {
            return Entries[59] ?? DecodeString(59, 1017, 8);
        }

        public static string DecodedString60()
        {
            return Entries[60] ?? DecodeString(60, 1025, 23);
        }

        public static string DecodedString61()
        {
            return Entries[61] ?? DecodeString(61, 1048, 4);
        }

        public static string DecodedString62()
        {
            // Another one-byte slice, at 1052. The next entry starts at 1053.
            return Entries[62] ?? DecodeString(62, 1052, 1);
        }

        public static string DecodedString63()
        {
            return Entries[63] ?? DecodeString(63, 1053, 23);
        }

        public static string DecodedString64()
        {
            return Entries[64] ?? DecodeString(64, 1076, 6);
        }

        public static string DecodedString65()
        {
            return Entries[65] ?? DecodeString(65, 1082, 13);
        }

        public static string DecodedString66()
        {
            return Entries[66] ?? DecodeString(66, 1095, 11);
        }

        public static string DecodedString67()
        {
            return Entries[67] ?? DecodeString(67, 1106, 14);
        }

        public static string DecodedString68()
        {
            // A one-byte slice at 1120, between entry 67 (1106 + 14 = 1120) and entry 69 at 1121.
            return Entries[68] ?? DecodeString(68, 1120, 1);
        }

        public static string DecodedString69()
        {
            return Entries[69] ?? DecodeString(69, 1121, 4);
        }

        public static string DecodedString70()
        {
            return Entries[70] ?? DecodeString(70, 1125, 30);
        }

        public static string DecodedString71()
        {
            return Entries[71] ?? DecodeString(71, 1155, 36);
        }

        public static string DecodedString72()
        {
            return Entries[72] ?? DecodeString(72, 1191, 43);
        }

        public static string DecodedString73()
        {
            return Entries[73] ?? DecodeString(73, 1234, 39);
        }

        public static string DecodedString74()
        {
            return Entries[74] ?? DecodeString(74, 1273, 34);
        }

        public static string DecodedString75()
        {
            return Entries[75] ?? DecodeString(75, 1307, 27);
        }

        public static string DecodedString76()
        {
            return Entries[76] ?? DecodeString(76, 1334, 59);
        }

        public static string DecodedString77()
        {
            // 69 bytes, 1393 through 1461. Because decoding is lazy, this cost is paid only if
            // entry 77 is actually requested.
            return Entries[77] ?? DecodeString(77, 1393, 69);
        }

        public static string DecodedString78()
        {
            return Entries[78] ?? DecodeString(78, 1462, 61);
        }

        public static string DecodedString79()
        {
            return Entries[79] ?? DecodeString(79, 1523, 77);
        }

        public static string DecodedString80()
        {
            return Entries[80] ?? DecodeString(80, 1600, 62);
        }

        public static string DecodedString81()
        {
            return Entries[81] ?? DecodeString(81, 1662, 26);
        }

        public static string DecodedString82()
        {
            return Entries[82] ?? DecodeString(82, 1688, 62);
        }

        public static string DecodedString83()
        {
            return Entries[83] ?? DecodeString(83, 1750, 28);
        }

        public static string DecodedString84()
        {
            // A 2-byte slice, 1778 and 1779, followed by two 3-byte slices at 1780 and 1783.
            return Entries[84] ?? DecodeString(84, 1778, 2);
        }

        public static string DecodedString85()
        {
            return Entries[85] ?? DecodeString(85, 1780, 3);
        }

        public static string DecodedString86()
        {
            return Entries[86] ?? DecodeString(86, 1783, 3);
        }

        public static string DecodedString87()
        {
            return Entries[87] ?? DecodeString(87, 1786, 41);
        }

        public static string DecodedString88()
        {
            return Entries[88] ?? DecodeString(88, 1827, 32);
        }

        public static string DecodedString89()
        {
            return Entries[89] ?? DecodeString(89, 1859, 2);
        }

        public static string DecodedString90()
        {
            return Entries[90] ?? DecodeString(90, 1861, 33);
        }

        public static string DecodedString91()
        {
            // One byte at 1894. Entry 92 follows at 1895.
            return Entries[91] ?? DecodeString(91, 1894, 1);
        }

        public static string DecodedString92()
        {
            return Entries[92] ?? DecodeString(92, 1895, 26);
        }

        public static string DecodedString93()
        {
            return Entries[93] ?? DecodeString(93, 1921, 7);
        }

        public static string DecodedString94()
        {
            return Entries[94] ?? DecodeString(94, 1928, 29);
        }

        public static string DecodedString95()
        {
            return Entries[95] ?? DecodeString(95, 1957, 10);
        }

        public static string DecodedString96()
        {
            return Entries[96] ?? DecodeString(96, 1967, 51);
        }

        public static string DecodedString97()
        {
            return Entries[97] ?? DecodeString(97, 2018, 16);
        }

        public static string DecodedString98()
        {
            return Entries[98] ?? DecodeString(98, 2034, 48);
        }

        public static string DecodedString99()
        {
            return Entries[99] ?? DecodeString(99, 2082, 10);
        }

        public static string DecodedString100()
        {
            return Entries[100] ?? DecodeString(100, 2092, 42);
        }

        public static string DecodedString101()
        {
            return Entries[101] ?? DecodeString(101, 2134, 12);
        }

        public static string DecodedString102()
        {
            // 70 bytes from 2146, ending at 2215. 2146 + 70 = 2216, entry 103's offset.
            return Entries[102] ?? DecodeString(102, 2146, 70);
        }

        public static string DecodedString103()
        {
            return Entries[103] ?? DecodeString(103, 2216, 20);
        }

        public static string DecodedString104()
        {
            // 72 bytes at 2236. Together with entry 103 (2216 + 20 = 2236) this keeps the slices
            // without gaps or overlap.
            return Entries[104] ?? DecodeString(104, 2236, 72);
        }

        public static string DecodedString105()
        {
            return Entries[105] ?? DecodeString(105, 2308, 22);
        }

        public static string DecodedString106()
        {
            return Entries[106] ?? DecodeString(106, 2330, 52);
        }

        public static string DecodedString107()
        {
            return Entries[107] ?? DecodeString(107, 2382, 43);
        }

        public static string DecodedString108()
        {
            return Entries[108] ?? DecodeString(108, 2425, 51);
        }

        public static string DecodedString109()
        {
            return Entries[109] ?? DecodeString(109, 2476, 7);
        }

        public static string DecodedString110()
        {
            return Entries[110] ?? DecodeString(110, 2483, 17);
        }

        public static string DecodedString111()
        {
            return Entries[111] ?? DecodeString(111, 2500, 43);
        }

        public static string DecodedString112()
        {
            return Entries[112] ?? DecodeString(112, 2543, 20);
        }

        public static string DecodedString113()
        {
            return Entries[113] ?? DecodeString(113, 2563, 10);
        }

        public static string DecodedString114()
        {
            return Entries[114] ?? DecodeString(114, 2573, 45);
        }

        public static string DecodedString115()
        {
            return Entries[115] ?? DecodeString(115, 2618, 12);
        }

        public static string DecodedString116()
        {
            // Entries 115 and 116 both have length 12, at 2618 and 2630. The gap between their
            // offsets equals that length.
            return Entries[116] ?? DecodeString(116, 2630, 12);
        }

        public static string DecodedString117()
        {
            return Entries[117] ?? DecodeString(117, 2642, 13);
        }

        public static string DecodedString118()
        {
            return Entries[118] ?? DecodeString(118, 2655, 14);
        }

        public static string DecodedString119()
        {
            return Entries[119] ?? DecodeString(119, 2669, 14);
        }

        public static string DecodedString120()
        {
            return Entries[120] ?? DecodeString(120, 2683, 19);
        }

        public static string DecodedString121()
        {
            return Entries[121] ?? DecodeString(121, 2702, 12);
        }

        public static string DecodedString122()
        {
            return Entries[122] ?? DecodeString(122, 2714, 57);
        }

        public static string DecodedString123()
        {
            return Entries[123] ?? DecodeString(123, 2771, 39);
        }

        public static string DecodedString124()
        {
            return Entries[124] ?? DecodeString(124, 2810, 42);
        }

        public static string DecodedString125()
        {
            return Entries[125] ?? DecodeString(125, 2852, 11);
        }

        public static string DecodedString126()
        {
            return Entries[126] ?? DecodeString(126, 2863, 21);
        }

        public static string DecodedString127()
        {
            return Entries[127] ?? DecodeString(127, 2884, 51);
        }

        public static string DecodedString128()
        {
            return Entries[128] ?? DecodeString(128, 2935, 27);
        }

        public static string DecodedString129()
        {
            return Entries[129] ?? DecodeString(129, 2962, 34);
        }

        public static string DecodedString130()
        {
            return Entries[130] ?? DecodeString(130, 2996, 38);
        }

        public static string DecodedString131()
        {
            return Entries[131] ?? DecodeString(131, 3034, 17);
        }

        public static string DecodedString132()
        {
            return Entries[132] ?? DecodeString(132, 3051, 18);
        }

        public static string DecodedString133()
        {
            // Two 2-byte slices in a row: 3069 to 3070 here, and 3071 to 3072 for entry 134.
            return Entries[133] ?? DecodeString(133, 3069, 2);
        }

        public static string DecodedString134()
        {
            return Entries[134] ?? DecodeString(134, 3071, 2);
        }

        public static string DecodedString135()
        {
            return Entries[135] ?? DecodeString(135, 3073, 13);
        }

        public static string DecodedString136()
        {
            return Entries[136] ?? DecodeString(136, 3086, 26);
        }

        public static string DecodedString137()
        {
            return Entries[137] ?? DecodeString(137, 3112, 17);
        }

        public static string DecodedString138()
        {
            return Entries[138] ?? DecodeString(138, 3129, 15);
        }

        public static string DecodedString139()
        {
            return Entries[139] ?? DecodeString(139, 3144, 54);
        }

        public static string DecodedString140()
        {
            // 2 bytes at 3198, then entry 141 reads 4 bytes at 3200.
            return Entries[140] ?? DecodeString(140, 3198, 2);
        }

        public static string DecodedString141()
        {
            return Entries[141] ?? DecodeString(141, 3200, 4);
        }

        public static string DecodedString142()
        {
            return Entries[142] ?? DecodeString(142, 3204, 50);
        }

        public static string DecodedString143()
        {
            return Entries[143] ?? DecodeString(143, 3254, 26);
        }

        public static string DecodedString144()
        {
            return Entries[144] ?? DecodeString(144, 3280, 8);
        }

        public static string DecodedString145()
        {
            return Entries[145] ?? DecodeString(145, 3288, 30);
        }

        public static string DecodedString146()
        {
            // 64 bytes, 3318 through 3381. If EncodedBytes ended before byte 3382, this call would
            // throw, while every entry up to 145 would still decode.
            return Entries[146] ?? DecodeString(146, 3318, 64);
        }

        public static string DecodedString147()
        {
            return Entries[147] ?? DecodeString(147, 3382, 43);
        }

        public static string DecodedString148()
        {
            return Entries[148] ?? DecodeString(148, 3425, 10);
        }

        public static string DecodedString149()
        {
            return Entries[149] ?? DecodeString(149, 3435, 38);
        }

        public static string DecodedString150()
        {
            return Entries[150] ?? DecodeString(150, 3473, 32);
        }

        public static string DecodedString151()
        {
            return Entries[151] ?? DecodeString(151, 3505, 5);
        }

        public static string DecodedString152()
        {
            return Entries[152] ?? DecodeString(152, 3510, 62);
        }

        public static string DecodedString153()
        {
            // 66 bytes from 3572, so entry 154 starts at 3638.
            return Entries[153] ?? DecodeString(153, 3572, 66);
        }

        public static string DecodedString154()
        {
            return Entries[154] ?? DecodeString(154, 3638, 22);
        }

        public static string DecodedString155()
        {
            return Entries[155] ?? DecodeString(155, 3660, 4);
        }

        public static string DecodedString156()
        {
            return Entries[156] ?? DecodeString(156, 3664, 19);
        }

        public static string DecodedString157()
        {
            return Entries[157] ?? DecodeString(157, 3683, 33);
        }

        public static string DecodedString158()
        {
            return Entries[158] ?? DecodeString(158, 3716, 72);
        }

        public static string DecodedString159()
        {
            return Entries[159] ?? DecodeString(159, 3788, 45);
        }

        public static string DecodedString160()
        {
            return Entries[160] ?? DecodeString(160, 3833, 4);
        }

        public static string DecodedString161()
        {
            return Entries[161] ?? DecodeString(161, 3837, 53);
        }

        public static string DecodedString162()
        {
            return Entries[162] ?? DecodeString(162, 3890, 6);
        }

        public static string DecodedString163()
        {
            return Entries[163] ?? DecodeString(163, 3896, 21);
        }

        public static string DecodedString164()
        {
            return Entries[164] ?? DecodeString(164, 3917, 15);
        }

        public static string DecodedString165()
        {
            return Entries[165] ?? DecodeString(165, 3932, 28);
        }

        public static string DecodedString166()
        {
            return Entries[166] ?? DecodeString(166, 3960, 16);
        }

        public static string DecodedString167()
        {
            return Entries[167] ?? DecodeString(167, 3976, 18);
        }

        public static string DecodedString168()
        {
            return Entries[168] ?? DecodeString(168, 3994, 4);
        }

        public static string DecodedString169()
        {
            return Entries[169] ?? DecodeString(169, 3998, 23);
        }

        public static string DecodedString170()
        {
            return Entries[170] ?? DecodeString(170, 4021, 19);
        }

        public static string DecodedString171()
        {
            // A one-byte slice at 4040. 4021 + 19 from entry 170 confirms the start.
            return Entries[171] ?? DecodeString(171, 4040, 1);
        }

        public static string DecodedString172()
        {
            return Entries[172] ?? DecodeString(172, 4041, 53);
        }

        public static string DecodedString173()
        {
            return Entries[173] ?? DecodeString(173, 4094, 47);
        }

        public static string DecodedString174()
        {
            return Entries[174] ?? DecodeString(174, 4141, 32);
        }

        public static string DecodedString175()
        {
            return Entries[175] ?? DecodeString(175, 4173, 47);
        }

        public static string DecodedString176()
        {
            return Entries[176] ?? DecodeString(176, 4220, 7);
        }

        public static string DecodedString177()
        {
            return Entries[177] ?? DecodeString(177, 4227, 76);
        }

        public static string DecodedString178()
        {
            // 96 bytes, 4303 through 4398, the second-longest slice in the table. Only entry 234
            // is longer.
            return Entries[178] ?? DecodeString(178, 4303, 96);
        }

        public static string DecodedString179()
        {
            return Entries[179] ?? DecodeString(179, 4399, 51);
        }

        public static string DecodedString180()
        {
            return Entries[180] ?? DecodeString(180, 4450, 71);
        }

        public static string DecodedString181()
        {
            return Entries[181] ?? DecodeString(181, 4521, 39);
        }

        public static string DecodedString182()
        {
            return Entries[182] ?? DecodeString(182, 4560, 73);
        }

        public static string DecodedString183()
        {
            // 83 bytes from 4633. 4633 + 83 = 4716, where entry 184 begins.
            return Entries[183] ?? DecodeString(183, 4633, 83);
        }

        public static string DecodedString184()
        {
            return Entries[184] ?? DecodeString(184, 4716, 25);
        }

        public static string DecodedString185()
        {
            return Entries[185] ?? DecodeString(185, 4741, 46);
        }

        public static string DecodedString186()
        {
            return Entries[186] ?? DecodeString(186, 4787, 56);
        }

        public static string DecodedString187()
        {
            // One byte at 4843, between 4787 + 56 and entry 188 at 4844.
            return Entries[187] ?? DecodeString(187, 4843, 1);
        }

        public static string DecodedString188()
        {
            return Entries[188] ?? DecodeString(188, 4844, 52);
        }

        public static string DecodedString189()
        {
            return Entries[189] ?? DecodeString(189, 4896, 42);
        }

        public static string DecodedString190()
        {
            return Entries[190] ?? DecodeString(190, 4938, 38);
        }

        public static string DecodedString191()
        {
            return Entries[191] ?? DecodeString(191, 4976, 49);
        }

        public static string DecodedString192()
        {
            return Entries[192] ?? DecodeString(192, 5025, 54);
        }

        public static string DecodedString193()
        {
            return Entries[193] ?? DecodeString(193, 5079, 52);
        }

        public static string DecodedString194()
        {
            return Entries[194] ?? DecodeString(194, 5131, 39);
        }

        public static string DecodedString195()
        {
            return Entries[195] ?? DecodeString(195, 5170, 37);
        }

        public static string DecodedString196()
        {
            // One byte at 5207. 5170 + 37 from entry 195 gives the offset.
            return Entries[196] ?? DecodeString(196, 5207, 1);
        }

        public static string DecodedString197()
        {
            return Entries[197] ?? DecodeString(197, 5208, 28);
        }

        public static string DecodedString198()
        {
            return Entries[198] ?? DecodeString(198, 5236, 21);
        }

        public static string DecodedString199()
        {
            return Entries[199] ?? DecodeString(199, 5257, 28);
        }

        public static string DecodedString200()
        {
            return Entries[200] ?? DecodeString(200, 5285, 39);
        }

        public static string DecodedString201()
        {
            return Entries[201] ?? DecodeString(201, 5324, 41);
        }

        public static string DecodedString202()
        {
            return Entries[202] ?? DecodeString(202, 5365, 13);
        }

        public static string DecodedString203()
        {
            return Entries[203] ?? DecodeString(203, 5378, 23);
        }

        public static string DecodedString204()
        {
            return Entries[204] ?? DecodeString(204, 5401, 7);
        }

        public static string DecodedString205()
        {
            return Entries[205] ?? DecodeString(205, 5408, 6);
        }

        public static string DecodedString206()
        {
            return Entries[206] ?? DecodeString(206, 5414, 20);
        }

        public static string DecodedString207()
        {
            // 2 bytes, 5434 and 5435. Entry 208 then reads 6 bytes from 5436.
            return Entries[207] ?? DecodeString(207, 5434, 2);
        }

        public static string DecodedString208()
        {
            return Entries[208] ?? DecodeString(208, 5436, 6);
        }

        public static string DecodedString209()
        {
            return Entries[209] ?? DecodeString(209, 5442, 26);
        }

        public static string DecodedString210()
        {
            // 68 bytes at 5468 to 5535. Entry 211 starts at 5536.
            return Entries[210] ?? DecodeString(210, 5468, 68);
        }

        public static string DecodedString211()
        {
            return Entries[211] ?? DecodeString(211, 5536, 23);
        }

        public static string DecodedString212()
        {
            return Entries[212] ?? DecodeString(212, 5559, 15);
        }

        public static string DecodedString213()
        {
            return Entries[213] ?? DecodeString(213, 5574, 34);
        }

        public static string DecodedString214()
        {
            return Entries[214] ?? DecodeString(214, 5608, 46);
        }

        public static string DecodedString215()
        {
            return Entries[215] ?? DecodeString(215, 5654, 71);
        }

        public static string DecodedString216()
        {
            return Entries[216] ?? DecodeString(216, 5725, 15);
        }

        public static string DecodedString217()
        {
            // 74 bytes from 5740. 5740 + 74 = 5814 for entry 218.
            return Entries[217] ?? DecodeString(217, 5740, 74);
        }

        public static string DecodedString218()
        {
            return Entries[218] ?? DecodeString(218, 5814, 34);
        }

        public static string DecodedString219()
        {
            return Entries[219] ?? DecodeString(219, 5848, 22);
        }

        public static string DecodedString220()
        {
            return Entries[220] ?? DecodeString(220, 5870, 9);
        }

        public static string DecodedString221()
        {
            return Entries[221] ?? DecodeString(221, 5879, 38);
        }

        public static string DecodedString222()
        {
            return Entries[222] ?? DecodeString(222, 5917, 21);
        }

        public static string DecodedString223()
        {
            return Entries[223] ?? DecodeString(223, 5938, 47);
        }

        public static string DecodedString224()
        {
            return Entries[224] ?? DecodeString(224, 5985, 52);
        }

        public static string DecodedString225()
        {
            return Entries[225] ?? DecodeString(225, 6037, 62);
        }

        public static string DecodedString226()
        {
            return Entries[226] ?? DecodeString(226, 6099, 15);
        }

        public static string DecodedString227()
        {
            // One byte at 6114. 6099 + 15 from entry 226 leads here.
            return Entries[227] ?? DecodeString(227, 6114, 1);
        }

        public static string DecodedString228()
        {
            return Entries[228] ?? DecodeString(228, 6115, 43);
        }

        public static string DecodedString229()
        {
            return Entries[229] ?? DecodeString(229, 6158, 20);
        }

        public static string DecodedString230()
        {
            return Entries[230] ?? DecodeString(230, 6178, 50);
        }

        public static string DecodedString231()
        {
            return Entries[231] ?? DecodeString(231, 6228, 52);
        }

        public static string DecodedString232()
        {
            return Entries[232] ?? DecodeString(232, 6280, 68);
        }

        public static string DecodedString233()
        {
            // One byte at 6348, right before the longest slice.
            return Entries[233] ?? DecodeString(233, 6348, 1);
        }

        public static string DecodedString234()
        {
            // The longest slice, 101 bytes covering 6349 through 6449. Entry 235 starts at 6349 +
            // 101 = 6450.
            return Entries[234] ?? DecodeString(234, 6349, 101);
        }

        public static string DecodedString235()
        {
            return Entries[235] ?? DecodeString(235, 6450, 40);
        }

        public static string DecodedString236()
        {
            return Entries[236] ?? DecodeString(236, 6490, 44);
        }

        public static string DecodedString237()
        {
            return Entries[237] ?? DecodeString(237, 6534, 71);
        }

        public static string DecodedString238()
        {
            return Entries[238] ?? DecodeString(238, 6605, 73);
        }

        public static string DecodedString239()
        {
            return Entries[239] ?? DecodeString(239, 6678, 40);
        }

        public static string DecodedString240()
        {
            // 70 bytes from 6718 to 6787. The run of equal-length entries that follows starts at
            // 6788.
            return Entries[240] ?? DecodeString(240, 6718, 70);
        }

        public static string DecodedString241()
        {
            // The first of thirteen consecutive 20-byte slices, entries 241 through 253. Entry k
            // in that run starts at 6788 + 20 × (k - 241). For example, entry 247 is at 6788 + 120
            // = 6908.
            return Entries[241] ?? DecodeString(241, 6788, 20);
        }

        public static string DecodedString242()
        {
            return Entries[242] ?? DecodeString(242, 6808, 20);
        }

        public static string DecodedString243()
        {
            return Entries[243] ?? DecodeString(243, 6828, 20);
        }

        public static string DecodedString244()
        {
            return Entries[244] ?? DecodeString(244, 6848, 20);
        }

        public static string DecodedString245()
        {
            return Entries[245] ?? DecodeString(245, 6868, 20);
        }

        public static string DecodedString246()
        {
            // Entry 246 in the 20-byte run: 6788 + 20 × 5 = 6888.
            return Entries[246] ?? DecodeString(246, 6888, 20);
        }

        public static string DecodedString247()
        {
            return Entries[247] ?? DecodeString(247, 6908, 20);
        }

        public static string DecodedString248()
        {
            return Entries[248] ?? DecodeString(248, 6928, 20);
        }

        public static string DecodedString249()
        {
            return Entries[249] ?? DecodeString(249, 6948, 20);
        }

        public static string DecodedString250()
        {
            return Entries[250] ?? DecodeString(250, 6968, 20);
        }

        public static string DecodedString251()
        {
            return Entries[251] ?? DecodeString(251, 6988, 20);
        }

        public static string DecodedString252()
        {
            return Entries[252] ?? DecodeString(252, 7008, 20);
        }

        public static string DecodedString253()
        {
            // The last slice of the 20-byte run: 6788 + 20 × 12 = 7028. It ends at 7047, and entry
            // 254 starts at 7048.
            return Entries[253] ?? DecodeString(253, 7028, 20);
        }

        public static string DecodedString254()
        {
            return Entries[254] ?? DecodeString(254, 7048, 48);
        }

        public static string DecodedString255()
        {
            return Entries[255] ?? DecodeString(255, 7096, 16);
        }

        public static string DecodedString256()
        {
            return Entries[256] ?? DecodeString(256, 7112, 19);
        }

        public static string DecodedString257()
        {
            // 2 bytes at 7131, then a one-byte slice at 7133 for entry 258.
            return Entries[257] ?? DecodeString(257, 7131, 2);
        }

        public static string DecodedString258()
        {
            // One byte at 7133. 7131 + 2 from entry 257 gives the start, and entry 259 follows at
            // 7134.
            return Entries[258] ?? DecodeString(258, 7133, 1);
        }

        public static string DecodedString259()
        {
            return Entries[259] ?? DecodeString(259, 7134, 41);
        }

        public static string DecodedString260()
        {
            return Entries[260] ?? DecodeString(260, 7175, 49);
        }

        public static string DecodedString261()
        {
            return Entries[261] ?? DecodeString(261, 7224, 19);
        }

        public static string DecodedString262()
        {
            return Entries[262] ?? DecodeString(262, 7243, 67);
        }

        public static string DecodedString263()
        {
            return Entries[263] ?? DecodeString(263, 7310, 71);
        }

        public static string DecodedString264()
        {
            return Entries[264] ?? DecodeString(264, 7381, 80);
        }

        public static string DecodedString265()
        {
            // 92 bytes, 7461 through 7552, the third-longest slice.
            return Entries[265] ?? DecodeString(265, 7461, 92);
        }

        public static string DecodedString266()
        {
            return Entries[266] ?? DecodeString(266, 7553, 41);
        }

        public static string DecodedString267()
        {
            return Entries[267] ?? DecodeString(267, 7594, 17);
        }

        public static string DecodedString268()
        {
            return Entries[268] ?? DecodeString(268, 7611, 18);
        }

        public static string DecodedString269()
        {
            return Entries[269] ?? DecodeString(269, 7629, 14);
        }

        public static string DecodedString270()
        {
            return Entries[270] ?? DecodeString(270, 7643, 6);
        }

        public static string DecodedString271()
        {
            return Entries[271] ?? DecodeString(271, 7649, 10);
        }

        public static string DecodedString272()
        {
            return Entries[272] ?? DecodeString(272, 7659, 16);
        }

        public static string DecodedString273()
        {
            return Entries[273] ?? DecodeString(273, 7675, 19);
        }

        public static string DecodedString274()
        {
            return Entries[274] ?? DecodeString(274, 7694, 23);
        }

        public static string DecodedString275()
        {
            return Entries[275] ?? DecodeString(275, 7717, 29);
        }

        public static string DecodedString276()
        {
            return Entries[276] ?? DecodeString(276, 7746, 21);
        }

        public static string DecodedString277()
        {
            return Entries[277] ?? DecodeString(277, 7767, 18);
        }

        public static string DecodedString278()
        {
            return Entries[278] ?? DecodeString(278, 7785, 11);
        }

        public static string DecodedString279()
        {
            return Entries[279] ?? DecodeString(279, 7796, 17);
        }

        public static string DecodedString280()
        {
            return Entries[280] ?? DecodeString(280, 7813, 21);
        }

        public static string DecodedString281()
        {
            return Entries[281] ?? DecodeString(281, 7834, 23);
        }

        public static string DecodedString282()
        {
            return Entries[282] ?? DecodeString(282, 7857, 25);
        }

        public static string DecodedString283()
        {
            return Entries[283] ?? DecodeString(283, 7882, 20);
        }

        public static string DecodedString284()
        {
            // Entries 284 and 285 both read 12 bytes, at 7902 and 7914.
            return Entries[284] ?? DecodeString(284, 7902, 12);
        }

        public static string DecodedString285()
        {
            return Entries[285] ?? DecodeString(285, 7914, 12);
        }

        public static string DecodedString286()
        {
            return Entries[286] ?? DecodeString(286, 7926, 9);
        }

        public static string DecodedString287()
        {
            return Entries[287] ?? DecodeString(287, 7935, 24);
        }

        public static string DecodedString288()
        {
            return Entries[288] ?? DecodeString(288, 7959, 13);
        }

        public static string DecodedString289()
        {
            return Entries[289] ?? DecodeString(289, 7972, 13);
        }

        public static string DecodedString290()
        {
            return Entries[290] ?? DecodeString(290, 7985, 32);
        }

        public static string DecodedString291()
        {
            return Entries[291] ?? DecodeString(291, 8017, 34);
        }

        public static string DecodedString292()
        {
            return Entries[292] ?? DecodeString(292, 8051, 32);
        }

        public static string DecodedString293()
        {
            return Entries[293] ?? DecodeString(293, 8083, 31);
        }

        public static string DecodedString294()
        {
            return Entries[294] ?? DecodeString(294, 8114, 53);
        }

        public static string DecodedString295()
        {
            return Entries[295] ?? DecodeString(295, 8167, 43);
        }

        public static string DecodedString296()
        {
            return Entries[296] ?? DecodeString(296, 8210, 41);
        }

        public static string DecodedString297()
        {
            return Entries[297] ?? DecodeString(297, 8251, 42);
        }

        public static string DecodedString298()
        {
            // 42 bytes from 8293, the same length as entry 297 just before it (8251 + 42 = 8293).
            return Entries[298] ?? DecodeString(298, 8293, 42);
        }

        public static string DecodedString299()
        {
            return Entries[299] ?? DecodeString(299, 8335, 33);
        }

        public static string DecodedString300()
        {
            return Entries[300] ?? DecodeString(300, 8368, 51);
        }

        public static string DecodedString301()
        {
            return Entries[301] ?? DecodeString(301, 8419, 52);
        }

        public static string DecodedString302()
        {
            return Entries[302] ?? DecodeString(302, 8471, 49);
        }

        public static string DecodedString303()
        {
            // Entries 302 and 303 both span 49 bytes: 8471 + 49 = 8520 and 8520 + 49 = 8569.
            return Entries[303] ?? DecodeString(303, 8520, 49);
        }

        public static string DecodedString304()
        {
            return Entries[304] ?? DecodeString(304, 8569, 45);
        }

        public static string DecodedString305()
        {
            return Entries[305] ?? DecodeString(305, 8614, 47);
        }

        public static string DecodedString306()
        {
            return Entries[306] ?? DecodeString(306, 8661, 48);
        }

        public static string DecodedString307()
        {
            return Entries[307] ?? DecodeString(307, 8709, 47);
        }

        public static string DecodedString308()
        {
            return Entries[308] ?? DecodeString(308, 8756, 41);
        }

        public static string DecodedString309()
        {
            return Entries[309] ?? DecodeString(309, 8797, 45);
        }

        public static string DecodedString310()
        {
            return Entries[310] ?? DecodeString(310, 8842, 19);
        }

        public static string DecodedString311()
        {
            return Entries[311] ?? DecodeString(311, 8861, 13);
        }

        public static string DecodedString312()
        {
            return Entries[312] ?? DecodeString(312, 8874, 14);
        }

        public static string DecodedString313()
        {
            return Entries[313] ?? DecodeString(313, 8888, 23);
        }

        public static string DecodedString314()
        {
            return Entries[314] ?? DecodeString(314, 8911, 23);
        }

        public static string DecodedString315()
        {
            return Entries[315] ?? DecodeString(315, 8934, 13);
        }

        public static string DecodedString316()
        {
            // 16 bytes at 8947. Entry 317 then reads 15 bytes from 8963.
            return Entries[316] ?? DecodeString(316, 8947, 16);
        }

        public static string DecodedString317()
        {
            return Entries[317] ?? DecodeString(317, 8963, 15);
        }

        public static string DecodedString318()
        {
            return Entries[318] ?? DecodeString(318, 8978, 16);
        }

        public static string DecodedString319()
        {
            return Entries[319] ?? DecodeString(319, 8994, 11);
        }

        public static string DecodedString320()
        {
            return Entries[320] ?? DecodeString(320, 9005, 16);
        }

        public static string DecodedString321()
        {
            return Entries[321] ?? DecodeString(321, 9021, 21);
        }

        public static string DecodedString322()
        {
            return Entries[322] ?? DecodeString(322, 9042, 19);
        }

        public static string DecodedString323()
        {
            return Entries[323] ?? DecodeString(323, 9061, 29);
        }

        public static string DecodedString324()
        {
            return Entries[324] ?? DecodeString(324, 9090, 15);
        }

        public static string DecodedString325()
        {
            return Entries[325] ?? DecodeString(325, 9105, 16);
        }

        public static string DecodedString326()
        {
            return Entries[326] ?? DecodeString(326, 9121, 17);
        }

        public static string DecodedString327()
        {
            return Entries[327] ?? DecodeString(327, 9138, 10);
        }

        public static string DecodedString328()
        {
            return Entries[328] ?? DecodeString(328, 9148, 27);
        }

        public static string DecodedString329()
        {
            return Entries[329] ?? DecodeString(329, 9175, 27);
        }

        public static string DecodedString330()
        {
            return Entries[330] ?? DecodeString(330, 9202, 29);
        }

        public static string DecodedString331()
        {
            // Entries 330 and 331 each span 29 bytes: 9202 + 29 = 9231 and 9231 + 29 = 9260.
            return Entries[331] ?? DecodeString(331, 9231, 29);
        }

        public static string DecodedString332()
        {
            return Entries[332] ?? DecodeString(332, 9260, 14);
        }

        public static string DecodedString333()
        {
            return Entries[333] ?? DecodeString(333, 9274, 21);
        }

        public static string DecodedString334()
        {
            return Entries[334] ?? DecodeString(334, 9295, 10);
        }

        public static string DecodedString335()
        {
            return Entries[335] ?? DecodeString(335, 9305, 24);
        }

        public static string DecodedString336()
        {
            return Entries[336] ?? DecodeString(336, 9329, 21);
        }

        public static string DecodedString337()
        {
            return Entries[337] ?? DecodeString(337, 9350, 22);
        }

        public static string DecodedString338()
        {
            return Entries[338] ?? DecodeString(338, 9372, 23);
        }

        public static string DecodedString339()
        {
            return Entries[339] ?? DecodeString(339, 9395, 25);
        }

        public static string DecodedString340()
        {
            return Entries[340] ?? DecodeString(340, 9420, 24);
        }

        public static string DecodedString341()
        {
            return Entries[341] ?? DecodeString(341, 9444, 25);
        }

        public static string DecodedString342()
        {
            return Entries[342] ?? DecodeString(342, 9469, 34);
        }

        public static string DecodedString343()
        {
            return Entries[343] ?? DecodeString(343, 9503, 33);
        }

        public static string DecodedString344()
        {
            return Entries[344] ?? DecodeString(344, 9536, 15);
        }

        public static string DecodedString345()
        {
            return Entries[345] ?? DecodeString(345, 9551, 14);
        }

        public static string DecodedString346()
        {
            return Entries[346] ?? DecodeString(346, 9565, 21);
        }

        public static string DecodedString347()
        {
            return Entries[347] ?? DecodeString(347, 9586, 15);
        }

        public static string DecodedString348()
        {
            return Entries[348] ?? DecodeString(348, 9601, 22);
        }

        public static string DecodedString349()
        {
            // Entries 348 and 349 both read 22 bytes, at 9601 and 9623. 9623 + 22 = 9645 for entry
            // 350.
            return Entries[349] ?? DecodeString(349, 9623, 22);
        }

        public static string DecodedString350()
        {
            return Entries[350] ?? DecodeString(350, 9645, 25);
        }

        public static string DecodedString351()
        {
            return Entries[351] ?? DecodeString(351, 9670, 23);
        }

        public static string DecodedString352()
        {
            return Entries[352] ?? DecodeString(352, 9693, 16);
        }

        public static string DecodedString353()
        {
            return Entries[353] ?? DecodeString(353, 9709, 19);
        }

        public static string DecodedString354()
        {
            return Entries[354] ?? DecodeString(354, 9728, 27);
        }

        public static string DecodedString355()
        {
            return Entries[355] ?? DecodeString(355, 9755, 12);
        }

        public static string DecodedString356()
        {
            return Entries[356] ?? DecodeString(356, 9767, 13);
        }

        public static string DecodedString357()
        {
            return Entries[357] ?? DecodeString(357, 9780, 20);
        }

        public static string DecodedString358()
        {
            return Entries[358] ?? DecodeString(358, 9800, 17);
        }

        public static string DecodedString359()
        {
            return Entries[359] ?? DecodeString(359, 9817, 15);
        }

        public static string DecodedString360()
        {
            return Entries[360] ?? DecodeString(360, 9832, 11);
        }

        public static string DecodedString361()
        {
            return Entries[361] ?? DecodeString(361, 9843, 29);
        }

        public static string DecodedString362()
        {
            return Entries[362] ?? DecodeString(362, 9872, 38);
        }

        public static string DecodedString363()
        {
            return Entries[363] ?? DecodeString(363, 9910, 33);
        }

        public static string DecodedString364()
        {
            return Entries[364] ?? DecodeString(364, 9943, 36);
        }

        public static string DecodedString365()
        {
            // Entries 364 and 365 each span 36 bytes: 9943 + 36 = 9979 and 9979 + 36 = 10015.
            return Entries[365] ?? DecodeString(365, 9979, 36);
        }

        public static string DecodedString366()
        {
            return Entries[366] ?? DecodeString(366, 10015, 45);
        }

        public static string DecodedString367()
        {
            return Entries[367] ?? DecodeString(367, 10060, 37);
        }

        public static string DecodedString368()
        {
            return Entries[368] ?? DecodeString(368, 10097, 46);
        }

        public static string DecodedString369()
        {
            return Entries[369] ?? DecodeString(369, 10143, 43);
        }

        public static string DecodedString370()
        {
            // Entries 369 and 370 both read 43 bytes, from 10143 and 10186.
            return Entries[370] ?? DecodeString(370, 10186, 43);
        }

        public static string DecodedString371()
        {
            return Entries[371] ?? DecodeString(371, 10229, 21);
        }

        public static string DecodedString372()
        {
            return Entries[372] ?? DecodeString(372, 10250, 45);
        }

        public static string DecodedString373()
        {
            // 23 bytes at 10295. 10295 + 23 = 10318 is where the final slice begins.
            return Entries[373] ?? DecodeString(373, 10295, 23);
        }

        /// <summary>
        /// Returns the last entry, index 374. It is the highest index any accessor uses, which is
        /// why Entries needs at least 375 elements.
        /// </summary>
        public static string DecodedString374()
        {
            // 28 bytes from 10318 to 10345. This final slice sets the minimum length of
            // EncodedBytes at 10318 + 28 = 10346 bytes.
            return Entries[374] ?? DecodeString(374, 10318, 28);
        }
    }
}
