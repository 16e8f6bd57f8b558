/*
 * Decodes strings on demand from one shared UTF-8 byte buffer and keeps each result, so repeat
 * calls return the stored string instead of decoding again. Each public getter owns a fixed slot
 * number and a fixed byte range. It returns the string already in cachedStrings at that slot, or
 * calls DecodeString, which decodes the range from encodedData, writes the result into the slot
 * and returns it. Both static arrays are shared by every getter and must be assigned before the
 * first call, with encodedData holding at least 17282 bytes and cachedStrings at least 386
 * entries. The ranges run back to back from offset 0, each starting where the one before it ends,
 * so no two getters read the same bytes.
 */
namespace Localization
{
    [System.Runtime.InteropServices.StructLayout(System.Runtime.InteropServices.LayoutKind.Auto, CharSet = System.Runtime.InteropServices.CharSet.Auto)]
    internal partial class StringResources
    {
        /// <summary>
        /// The only source of text for every getter; this class reads it but never writes to it.
        /// Its length must reach 17282, the end of the final range (17273 plus 9 bytes), or the
        /// last getter throws ArgumentOutOfRangeException from Encoding.GetString instead of
        /// returning a string. Bytes past that point are never read by anything here.
        /// </summary>
        internal static byte[] encodedData;
        /// <summary>
        /// One slot per getter, indexed 0 to 385, so the array needs at least 386 entries. A null
        /// entry means the slot has not been decoded yet, and a non-null entry is returned as it
        /// is. Getters index the array with no null check, so calling one before the array is
        /// assigned throws NullReferenceException, and a shorter array throws
        /// IndexOutOfRangeException for the higher slots.
        /// </summary>
        internal static string[] cachedStrings;
        /// <summary>
        /// Takes a slot number, a byte offset and a byte count, decodes that range as UTF-8, stores
        /// the result in the slot and returns it. The getter supplies all three values, so keeping
        /// index equal to the getter's own slot is what ties a getter to its cache entry. Passing
        /// another getter's index would fill that other slot with this text, and it would then
        /// return the wrong string. count is measured in bytes, not chars, so text with multi-byte
        /// characters yields fewer chars than count.
        /// </summary>
        private static string DecodeString(int index, int offset, int count)
        {
            // Encoding.UTF8 replaces malformed byte sequences with U+FFFD rather than throwing, so
            // bad data still produces a string. A range that runs past the end of encodedData, or
            // a negative offset or count, throws ArgumentOutOfRangeException here, before anything
            // is stored. The slot then stays null, and the next call retries the same decode.
            string value = System.Text.Encoding.UTF8.GetString(encodedData, offset, count);
            // Storing before returning is what lets later calls take the ?? shortcut in the
            // getters. GetString never returns null, so once a slot is written it never looks
            // undecoded again, even for a zero-byte range. If two threads call the same getter
            // before the slot is filled, both decode and both write; each caller gets an equal
            // string, and the slot keeps whichever write lands last.
            cachedStrings[index] = value;
            return value;
        }
        /// <summary>
        /// Slot 0 covers the first 33 bytes of encodedData, offsets 0 through 32, so the next range
        /// has to start at 33.
        /// </summary>
        public static string GetString0()
        {
            // The ?? operator evaluates DecodeString only when the slot is null, so the first call
            // pays for decoding and every later call returns the same stored reference.
            return cachedStrings[0] ?? DecodeString(0, 0, 33);
        }
        /// <summary>
        /// Starts at 33, which is slot 0's offset of 0 plus its 33 bytes. Every later offset
        /// follows the same rule of previous offset plus previous count, and that rule is what
        /// keeps the ranges from overlapping or leaving gaps.
        /// </summary>
        public static string GetString1()
        {
            return cachedStrings[1] ?? DecodeString(1, 33, 9);
        }
        public static string GetString2()
        {
            // 42 = 33 + 9, so these 19 bytes, 42 through 60, sit directly after slot 1's range.
            return cachedStrings[2] ?? DecodeString(2, 42, 19);
        }
        public static string GetString3()
        {
            return cachedStrings[3] ?? DecodeString(3, 61, 4);
        }
        public static string GetString4()
        {
            return cachedStrings[4] ?? DecodeString(4, 65, 5);
        }
        public static string GetString5()
        {
            // Reads 42 bytes from 70 to 111. Slot 6 then starts at 112 = 70 + 42.
            return cachedStrings[5] ?? DecodeString(5, 70, 42);
        }
        public static string GetString6()
        {
            return cachedStrings[6] ?? DecodeString(6, 112, 17);
        }
        public static string GetString7()
        {
            return cachedStrings[7] ?? DecodeString(7, 129, 8);
        }
        public static string GetString8()
        {
            return cachedStrings[8] ?? DecodeString(8, 137, 11);
        }
        /// <summary>
        /// The first long range: 124 bytes from 148 through 271. Slot 10 starts at 272 = 148 + 124.
        /// </summary>
        public static string GetString9()
        {
            return cachedStrings[9] ?? DecodeString(9, 148, 124);
        }
        public static string GetString10()
        {
            return cachedStrings[10] ?? DecodeString(10, 272, 10);
        }
        public static string GetString11()
        {
            return cachedStrings[11] ?? DecodeString(11, 282, 12);
        }
        public static string GetString12()
        {
            return cachedStrings[12] ?? DecodeString(12, 294, 11);
        }
        public static string GetString13()
        {
            return cachedStrings[13] ?? DecodeString(13, 305, 18);
        }
        public static string GetString14()
        {
            return cachedStrings[14] ?? DecodeString(14, 323, 19);
        }
        public static string GetString15()
        {
            return cachedStrings[15] ?? DecodeString(15, 342, 20);
        }
        public static string GetString16()
        {
            // 91 bytes from 362 to 452. Since 362 + 91 = 453, slot 17 opens at 453.
            return cachedStrings[16] ?? DecodeString(16, 362, 91);
        }
        public static string GetString17()
        {
            return cachedStrings[17] ?? DecodeString(17, 453, 4);
        }
        public static string GetString18()
        {
            return cachedStrings[18] ?? DecodeString(18, 457, 23);
        }
        public static string GetString19()
        {
            return cachedStrings[19] ?? DecodeString(19, 480, 54);
        }
        public static string GetString20()
        {
            // Ends at byte 554 (534 + 21 - 1), which is why slots 21 and 22 both give 555 as their
            // offset.
            return cachedStrings[20] ?? DecodeString(20, 534, 21);
        }
        public static string GetString21()
        {
            // A count of 0 decodes to an empty string. That string is not null, so it is cached
            // like any other result, and only the first call reaches DecodeString. Because this
            // range takes no bytes, slot 22 starts at the same offset, 555. These are the only two
            // slots that share an offset, and they still read no common bytes.
            return cachedStrings[21] ?? DecodeString(21, 555, 0);
        }
        public static string GetString22()
        {
            // Reads bytes 555 through 560; the zero-length range of slot 21 leaves the offset
            // unchanged.
            return cachedStrings[22] ?? DecodeString(22, 555, 6);
        }
        public static string GetString23()
        {
            return cachedStrings[23] ?? DecodeString(23, 561, 6);
        }
        public static string GetString24()
        {
            return cachedStrings[24] ?? DecodeString(24, 567, 7);
        }
        public static string GetString25()
        {
            return cachedStrings[25] ?? DecodeString(25, 574, 29);
        }
        public static string GetString26()
        {
            return cachedStrings[26] ?? DecodeString(26, 603, 6);
        }
        public static string GetString27()
        {
            return cachedStrings[27] ?? DecodeString(27, 609, 24);
        }
        public static string GetString28()
        {
            // Two bytes, 633 and 634. They decode to two chars if both are single-byte UTF-8
            // units, or fewer if they form one sequence.
            return cachedStrings[28] ?? DecodeString(28, 633, 2);
        }
        public static string GetString29()
        {
            // One byte at 635 decodes to at most one char. Slot 30 follows at 636.
            return cachedStrings[29] ?? DecodeString(29, 635, 1);
        }
        public static string GetString30()
        {
            // 166 bytes from 636 to 801. 636 + 166 = 802 is where slot 31 begins.
            return cachedStrings[30] ?? DecodeString(30, 636, 166);
        }
        public static string GetString31()
        {
            return cachedStrings[31] ?? DecodeString(31, 802, 114);
        }
        public static string GetString32()
        {
            return cachedStrings[32] ?? DecodeString(32, 916, 6);
        }
        public static string GetString33()
        {
            return cachedStrings[33] ?? DecodeString(33, 922, 10);
        }
        public static string GetString34()
        {
            return cachedStrings[34] ?? DecodeString(34, 932, 14);
        }
        public static string GetString35()
        {
            return cachedStrings[35] ?? DecodeString(35, 946, 19);
        }
        public static string GetString36()
        {
            // 965 + 63 = 1028, the start of slot 37, which then runs for 118 bytes to 1145.
            return cachedStrings[36] ?? DecodeString(36, 965, 63);
        }
        public static string GetString37()
        {
            return cachedStrings[37] ?? DecodeString(37, 1028, 118);
        }
        public static string GetString38()
        {
            // 150 bytes from 1146 to 1295, ending right where slot 39 begins at 1296.
            return cachedStrings[38] ?? DecodeString(38, 1146, 150);
        }
        public static string GetString39()
        {
            return cachedStrings[39] ?? DecodeString(39, 1296, 23);
        }
        public static string GetString40()
        {
            return cachedStrings[40] ?? DecodeString(40, 1319, 27);
        }
        public static string GetString41()
        {
            return cachedStrings[41] ?? DecodeString(41, 1346, 4);
        }
        public static string GetString42()
        {
            return cachedStrings[42] ?? DecodeString(42, 1350, 15);
        }
        public static string GetString43()
        {
            return cachedStrings[43] ?? DecodeString(43, 1365, 26);
        }
        public static string GetString44()
        {
            // Slots 44, 45 and 46 each take 8 bytes, at 1391, 1399 and 1407. Equal lengths do not
            // mean shared content: each slot reads its own bytes and keeps its own cache entry.
            return cachedStrings[44] ?? DecodeString(44, 1391, 8);
        }
        public static string GetString45()
        {
            return cachedStrings[45] ?? DecodeString(45, 1399, 8);
        }
        public static string GetString46()
        {
            return cachedStrings[46] ?? DecodeString(46, 1407, 8);
        }
        public static string GetString47()
        {
            return cachedStrings[47] ?? DecodeString(47, 1415, 12);
        }
        public static string GetString48()
        {
            return cachedStrings[48] ?? DecodeString(48, 1427, 4);
        }
        public static string GetString49()
        {
            return cachedStrings[49] ?? DecodeString(49, 1431, 4);
        }
        public static string GetString50()
        {
            // 1435 + 89 = 1524, the offset handed to slot 51 on the next getter.
            return cachedStrings[50] ?? DecodeString(50, 1435, 89);
        }
        public static string GetString51()
        {
            // 168 bytes, 1524 through 1691, followed by slot 52 at 1692.
            return cachedStrings[51] ?? DecodeString(51, 1524, 168);
        }
        public static string GetString52()
        {
            return cachedStrings[52] ?? DecodeString(52, 1692, 142);
        }
        public static string GetString53()
        {
            return cachedStrings[53] ?? DecodeString(53, 1834, 74);
        }
        public static string GetString54()
        {
            // Two bytes at 1908 and 1909; slot 55 begins at 1910.
            return cachedStrings[54] ?? DecodeString(54, 1908, 2);
        }
        public static string GetString55()
        {
            return cachedStrings[55] ?? DecodeString(55, 1910, 48);
        }
        public static string GetString56()
        {
            return cachedStrings[56] ?? DecodeString(56, 1958, 4);
        }
        public static string GetString57()
        {
            return cachedStrings[57] ?? DecodeString(57, 1962, 7);
        }
        public static string GetString58()
        {
            // 99 bytes from 1969; 1969 + 99 = 2068 for slot 59.
            return cachedStrings[58] ?? DecodeString(58, 1969, 99);
        }
        public static string GetString59()
        {
            return cachedStrings[59] ?? DecodeString(59, 2068, 20);
        }
        public static string GetString60()
        {
            return cachedStrings[60] ?? DecodeString(60, 2088, 7);
        }
        /// <summary>
        /// From here through slot 130, lengths of 32, 7 and 5 bytes recur. Each slot still has a
        /// distinct offset: slot 61 reads 2095 to 2126, and slot 65 reads 2146 to 2177. Two getters
        /// with the same count therefore never return the same cached object unless their bytes
        /// happen to match.
        /// </summary>
        public static string GetString61()
        {
            return cachedStrings[61] ?? DecodeString(61, 2095, 32);
        }
        public static string GetString62()
        {
            return cachedStrings[62] ?? DecodeString(62, 2127, 7);
        }
        public static string GetString63()
        {
            return cachedStrings[63] ?? DecodeString(63, 2134, 7);
        }
        public static string GetString64()
        {
            // 2141 + 5 = 2146, the offset of the next 32-byte range in slot 65.
            return cachedStrings[64] ?? DecodeString(64, 2141, 5);
        }
        public static string GetString65()
        {
            return cachedStrings[65] ?? DecodeString(65, 2146, 32);
        }
        public static string GetString66()
        {
            return cachedStrings[66] ?? DecodeString(66, 2178, 7);
        }
        public static string GetString67()
        {
            return cachedStrings[67] ?? DecodeString(67, 2185, 32);
        }
        public static string GetString68()
        {
            return cachedStrings[68] ?? DecodeString(68, 2217, 7);
        }
        public static string GetString69()
        {
            return cachedStrings[69] ?? DecodeString(69, 2224, 5);
        }
        public static string GetString70()
        {
            return cachedStrings[70] ?? DecodeString(70, 2229, 32);
        }
        public static string GetString71()
        {
            return cachedStrings[71] ?? DecodeString(71, 2261, 7);
        }
        public static string GetString72()
        {
            return cachedStrings[72] ?? DecodeString(72, 2268, 5);
        }
        public static string GetString73()
        {
            return cachedStrings[73] ?? DecodeString(73, 2273, 32);
        }
        public static string GetString74()
        {
            return cachedStrings[74] ?? DecodeString(74, 2305, 5);
        }
        public static string GetString75()
        {
            return cachedStrings[75] ?? DecodeString(75, 2310, 32);
        }
        public static string GetString76()
        {
            return cachedStrings[76] ?? DecodeString(76, 2342, 7);
        }
        public static string GetString77()
        {
            return cachedStrings[77] ?? DecodeString(77, 2349, 5);
        }
        public static string GetString78()
        {
            return cachedStrings[78] ?? DecodeString(78, 2354, 32);
        }
        public static string GetString79()
        {
            return cachedStrings[79] ?? DecodeString(79, 2386, 7);
        }
        public static string GetString80()
        {
            return cachedStrings[80] ?? DecodeString(80, 2393, 32);
        }
        public static string GetString81()
        {
            return cachedStrings[81] ?? DecodeString(81, 2425, 5);
        }
        public static string GetString82()
        {
            return cachedStrings[82] ?? DecodeString(82, 2430, 32);
        }
        public static string GetString83()
        {
            return cachedStrings[83] ?? DecodeString(83, 2462, 7);
        }
        public static string GetString84()
        {
            return cachedStrings[84] ?? DecodeString(84, 2469, 7);
        }
        public static string GetString85()
        {
            return cachedStrings[85] ?? DecodeString(85, 2476, 5);
        }
        public static string GetString86()
        {
            return cachedStrings[86] ?? DecodeString(86, 2481, 32);
        }
        public static string GetString87()
        {
            return cachedStrings[87] ?? DecodeString(87, 2513, 7);
        }
        public static string GetString88()
        {
            return cachedStrings[88] ?? DecodeString(88, 2520, 5);
        }
        public static string GetString89()
        {
            return cachedStrings[89] ?? DecodeString(89, 2525, 32);
        }
        public static string GetString90()
        {
            return cachedStrings[90] ?? DecodeString(90, 2557, 7);
        }
        public static string GetString91()
        {
            return cachedStrings[91] ?? DecodeString(91, 2564, 5);
        }
        public static string GetString92()
        {
            return cachedStrings[92] ?? DecodeString(92, 2569, 32);
        }
        public static string GetString93()
        {
            return cachedStrings[93] ?? DecodeString(93, 2601, 7);
        }
        public static string GetString94()
        {
            return cachedStrings[94] ?? DecodeString(94, 2608, 5);
        }
        public static string GetString95()
        {
            return cachedStrings[95] ?? DecodeString(95, 2613, 32);
        }
        public static string GetString96()
        {
            return cachedStrings[96] ?? DecodeString(96, 2645, 7);
        }
        public static string GetString97()
        {
            // Slots 96 to 99 take 7 bytes each in a row, at 2645, 2652, 2659 and 2666. The four
            // offsets step by exactly 7.
            return cachedStrings[97] ?? DecodeString(97, 2652, 7);
        }
        public static string GetString98()
        {
            return cachedStrings[98] ?? DecodeString(98, 2659, 7);
        }
        public static string GetString99()
        {
            return cachedStrings[99] ?? DecodeString(99, 2666, 7);
        }
        public static string GetString100()
        {
            return cachedStrings[100] ?? DecodeString(100, 2673, 5);
        }
        public static string GetString101()
        {
            return cachedStrings[101] ?? DecodeString(101, 2678, 32);
        }
        public static string GetString102()
        {
            return cachedStrings[102] ?? DecodeString(102, 2710, 7);
        }
        public static string GetString103()
        {
            return cachedStrings[103] ?? DecodeString(103, 2717, 7);
        }
        public static string GetString104()
        {
            return cachedStrings[104] ?? DecodeString(104, 2724, 5);
        }
        public static string GetString105()
        {
            return cachedStrings[105] ?? DecodeString(105, 2729, 32);
        }
        public static string GetString106()
        {
            return cachedStrings[106] ?? DecodeString(106, 2761, 7);
        }
        public static string GetString107()
        {
            return cachedStrings[107] ?? DecodeString(107, 2768, 5);
        }
        public static string GetString108()
        {
            return cachedStrings[108] ?? DecodeString(108, 2773, 32);
        }
        public static string GetString109()
        {
            return cachedStrings[109] ?? DecodeString(109, 2805, 7);
        }
        public static string GetString110()
        {
            return cachedStrings[110] ?? DecodeString(110, 2812, 5);
        }
        public static string GetString111()
        {
            // Two 5-byte ranges in a row: slot 110 at 2812 and this one at 2817, so slot 112
            // starts at 2822.
            return cachedStrings[111] ?? DecodeString(111, 2817, 5);
        }
        public static string GetString112()
        {
            return cachedStrings[112] ?? DecodeString(112, 2822, 32);
        }
        public static string GetString113()
        {
            return cachedStrings[113] ?? DecodeString(113, 2854, 7);
        }
        public static string GetString114()
        {
            return cachedStrings[114] ?? DecodeString(114, 2861, 7);
        }
        public static string GetString115()
        {
            return cachedStrings[115] ?? DecodeString(115, 2868, 5);
        }
        public static string GetString116()
        {
            return cachedStrings[116] ?? DecodeString(116, 2873, 32);
        }
        public static string GetString117()
        {
            return cachedStrings[117] ?? DecodeString(117, 2905, 7);
        }
        public static string GetString118()
        {
            return cachedStrings[118] ?? DecodeString(118, 2912, 7);
        }
        public static string GetString119()
        {
            return cachedStrings[119] ?? DecodeString(119, 2919, 32);
        }
        public static string GetString120()
        {
            return cachedStrings[120] ?? DecodeString(120, 2951, 5);
        }
        public static string GetString121()
        {
            return cachedStrings[121] ?? DecodeString(121, 2956, 32);
        }
        public static string GetString122()
        {
            return cachedStrings[122] ?? DecodeString(122, 2988, 5);
        }
        public static string GetString123()
        {
            return cachedStrings[123] ?? DecodeString(123, 2993, 32);
        }
        public static string GetString124()
        {
            return cachedStrings[124] ?? DecodeString(124, 3025, 7);
        }
        public static string GetString125()
        {
            return cachedStrings[125] ?? DecodeString(125, 3032, 7);
        }
        public static string GetString126()
        {
            return cachedStrings[126] ?? DecodeString(126, 3039, 32);
        }
        public static string GetString127()
        {
            return cachedStrings[127] ?? DecodeString(127, 3071, 5);
        }
        public static string GetString128()
        {
            return cachedStrings[128] ?? DecodeString(128, 3076, 32);
        }
        public static string GetString129()
        {
            return cachedStrings[129] ?? DecodeString(129, 3108, 7);
        }
        public static string GetString130()
        {
            // Last 32-byte range of the repeating stretch, 3115 through 3146. Slot 131 starts at
            // 3147 with a 10-byte range.
            return cachedStrings[130] ?? DecodeString(130, 3115, 32);
        }
        public static string GetString131()
        {
            return cachedStrings[131] ?? DecodeString(131, 3147, 10);
        }
        public static string GetString132()
        {
            return cachedStrings[132] ?? DecodeString(132, 3157, 5);
        }
        public static string GetString133()
        {
            return cachedStrings[133] ?? DecodeString(133, 3162, 11);
        }
        public static string GetString134()
        {
            return cachedStrings[134] ?? DecodeString(134, 3173, 14);
        }
        public static string GetString135()
        {
            return cachedStrings[135] ?? DecodeString(135, 3187, 29);
        }
        public static string GetString136()
        {
            // Slots 136 to 138 each read 9 bytes, at 3216, 3225 and 3234. Slot 139 therefore
            // starts at 3234 + 9 = 3243.
            return cachedStrings[136] ?? DecodeString(136, 3216, 9);
        }
        public static string GetString137()
        {
            return cachedStrings[137] ?? DecodeString(137, 3225, 9);
        }
        public static string GetString138()
        {
            return cachedStrings[138] ?? DecodeString(138, 3234, 9);
        }
        public static string GetString139()
        {
            return cachedStrings[139] ?? DecodeString(139, 3243, 36);
        }
        public static string GetString140()
        {
            return cachedStrings[140] ?? DecodeString(140, 3279, 6);
        }
        public static string GetString141()
        {
            return cachedStrings[141] ?? DecodeString(141, 3285, 15);
        }
        public static string GetString142()
        {
            // 227 bytes from 3300 to 3526. Changing any count shifts every later offset by the
            // difference: lengthening this range by 3 bytes would move slot 143 from 3527 to 3530,
            // and every following slot would move by 3 as well.
            return cachedStrings[142] ?? DecodeString(142, 3300, 227);
        }
        public static string GetString143()
        {
            return cachedStrings[143] ?? DecodeString(143, 3527, 11);
        }
        public static string GetString144()
        {
            return cachedStrings[144] ?? DecodeString(144, 3538, 35);
        }
        public static string GetString145()
        {
            return cachedStrings[145] ?? DecodeString(145, 3573, 14);
        }
        public static string GetString146()
        {
            return cachedStrings[146] ?? DecodeString(146, 3587, 10);
        }
        public static string GetString147()
        {
            return cachedStrings[147] ?? DecodeString(147, 3597, 25);
        }
        public static string GetString148()
        {
            return cachedStrings[148] ?? DecodeString(148, 3622, 28);
        }
        public static string GetString149()
        {
            // 123 bytes from 3650; 3650 + 123 = 3773 for slot 150.
            return cachedStrings[149] ?? DecodeString(149, 3650, 123);
        }
        public static string GetString150()
        {
            return cachedStrings[150] ?? DecodeString(150, 3773, 11);
        }
        public static string GetString151()
        {
            return cachedStrings[151] ?? DecodeString(151, 3784, 4);
        }
        public static string GetString152()
        {
            return cachedStrings[152] ?? DecodeString(152, 3788, 6);
        }
        public static string GetString153()
        {
            return cachedStrings[153] ?? DecodeString(153, 3794, 8);
        }
        public static string GetString154()
        {
            return cachedStrings[154] ?? DecodeString(154, 3802, 14);
        }
        public static string GetString155()
        {
            // Slots 154 and 155 both read 14 bytes, at 3802 and 3816. Slot 156 follows at 3830.
            return cachedStrings[155] ?? DecodeString(155, 3816, 14);
        }
        public static string GetString156()
        {
            return cachedStrings[156] ?? DecodeString(156, 3830, 54);
        }
        public static string GetString157()
        {
            return cachedStrings[157] ?? DecodeString(157, 3884, 14);
        }
        public static string GetString158()
        {
            return cachedStrings[158] ?? DecodeString(158, 3898, 8);
        }
        public static string GetString159()
        {
            return cachedStrings[159] ?? DecodeString(159, 3906, 91);
        }
        public static string GetString160()
        {
            return cachedStrings[160] ?? DecodeString(160, 3997, 81);
        }
        public static string GetString161()
        {
            return cachedStrings[161] ?? DecodeString(161, 4078, 67);
        }
        public static string GetString162()
        {
            return cachedStrings[162] ?? DecodeString(162, 4145, 94);
        }
        public static string GetString163()
        {
            // Two bytes, 4239 and 4240, between the 94-byte range of slot 162 and the 56-byte
            // range of slot 164.
            return cachedStrings[163] ?? DecodeString(163, 4239, 2);
        }
        public static string GetString164()
        {
            return cachedStrings[164] ?? DecodeString(164, 4241, 56);
        }
        public static string GetString165()
        {
            return cachedStrings[165] ?? DecodeString(165, 4297, 102);
        }
        public static string GetString166()
        {
            return cachedStrings[166] ?? DecodeString(166, 4399, 114);
        }
        public static string GetString167()
        {
            return cachedStrings[167] ?? DecodeString(167, 4513, 8);
        }
        public static string GetString168()
        {
            return cachedStrings[168] ?? DecodeString(168, 4521, 12);
        }
        public static string GetString169()
        {
            return cachedStrings[169] ?? DecodeString(169, 4533, 9);
        }
        public static string GetString170()
        {
            return cachedStrings[170] ?? DecodeString(170, 4542, 7);
        }
        public static string GetString171()
        {
            return cachedStrings[171] ?? DecodeString(171, 4549, 6);
        }
        public static string GetString172()
        {
            // A 32-byte range outside the repeating stretch, at 4555 through 4586. Slot 173 begins
            // at 4587.
            return cachedStrings[172] ?? DecodeString(172, 4555, 32);
        }
        public static string GetString173()
        {
            return cachedStrings[173] ?? DecodeString(173, 4587, 104);
        }
        public static string GetString174()
        {
            return cachedStrings[174] ?? DecodeString(174, 4691, 7);
        }
        public static string GetString175()
        {
            return cachedStrings[175] ?? DecodeString(175, 4698, 87);
        }
        public static string GetString176()
        {
            return cachedStrings[176] ?? DecodeString(176, 4785, 33);
        }
        public static string GetString177()
        {
            return cachedStrings[177] ?? DecodeString(177, 4818, 97);
        }
        public static string GetString178()
        {
            return cachedStrings[178] ?? DecodeString(178, 4915, 73);
        }
        public static string GetString179()
        {
            return cachedStrings[179] ?? DecodeString(179, 4988, 30);
        }
        public static string GetString180()
        {
            return cachedStrings[180] ?? DecodeString(180, 5018, 35);
        }
        public static string GetString181()
        {
            // 165 bytes, 5053 to 5217. Slot 182 then reads 182 bytes from 5218, ending at 5399.
            return cachedStrings[181] ?? DecodeString(181, 5053, 165);
        }
        public static string GetString182()
        {
            return cachedStrings[182] ?? DecodeString(182, 5218, 182);
        }
        public static string GetString183()
        {
            return cachedStrings[183] ?? DecodeString(183, 5400, 138);
        }
        public static string GetString184()
        {
            return cachedStrings[184] ?? DecodeString(184, 5538, 113);
        }
        public static string GetString185()
        {
            return cachedStrings[185] ?? DecodeString(185, 5651, 69);
        }
        public static string GetString186()
        {
            return cachedStrings[186] ?? DecodeString(186, 5720, 51);
        }
        public static string GetString187()
        {
            return cachedStrings[187] ?? DecodeString(187, 5771, 93);
        }
        public static string GetString188()
        {
            // Three bytes at 5864; 5864 + 3 = 5867 for slot 189.
            return cachedStrings[188] ?? DecodeString(188, 5864, 3);
        }
        public static string GetString189()
        {
            return cachedStrings[189] ?? DecodeString(189, 5867, 101);
        }
        public static string GetString190()
        {
            return cachedStrings[190] ?? DecodeString(190, 5968, 58);
        }
        public static string GetString191()
        {
            return cachedStrings[191] ?? DecodeString(191, 6026, 51);
        }
        public static string GetString192()
        {
            return cachedStrings[192] ?? DecodeString(192, 6077, 26);
        }
        public static string GetString193()
        {
            return cachedStrings[193] ?? DecodeString(193, 6103, 7);
        }
        public static string GetString194()
        {
            return cachedStrings[194] ?? DecodeString(194, 6110, 16);
        }
        public static string GetString195()
        {
            return cachedStrings[195] ?? DecodeString(195, 6126, 66);
        }
        public static string GetString196()
        {
            return cachedStrings[196] ?? DecodeString(196, 6192, 13);
        }
        public static string GetString197()
        {
            // 210 bytes from 6205; slot 198 starts at 6205 + 210 = 6415.
            return cachedStrings[197] ?? DecodeString(197, 6205, 210);
        }
        public static string GetString198()
        {
            return cachedStrings[198] ?? DecodeString(198, 6415, 114);
        }
        public static string GetString199()
        {
            return cachedStrings[199] ?? DecodeString(199, 6529, 68);
        }
        public static string GetString200()
        {
            return cachedStrings[200] ?? DecodeString(200, 6597, 81);
        }
        public static string GetString201()
        {
            return cachedStrings[201] ?? DecodeString(201, 6678, 26);
        }
        public static string GetString202()
        {
            // 247 bytes from 6704 to 6950. Slot 220 uses the same count at 8738, but the ranges
            // are distinct.
            return cachedStrings[202] ?? DecodeString(202, 6704, 247);
        }
        public static string GetString203()
        {
            return cachedStrings[203] ?? DecodeString(203, 6951, 17);
        }
        public static string GetString204()
        {
            return cachedStrings[204] ?? DecodeString(204, 6968, 72);
        }
        public static string GetString205()
        {
            return cachedStrings[205] ?? DecodeString(205, 7040, 208);
        }
        public static string GetString206()
        {
            // 206 bytes, 7248 through 7453. Slot 207 begins at 7454.
            return cachedStrings[206] ?? DecodeString(206, 7248, 206);
        }
        public static string GetString207()
        {
            return cachedStrings[207] ?? DecodeString(207, 7454, 53);
        }
        public static string GetString208()
        {
            return cachedStrings[208] ?? DecodeString(208, 7507, 49);
        }
        public static string GetString209()
        {
            return cachedStrings[209] ?? DecodeString(209, 7556, 109);
        }
        public static string GetString210()
        {
            // 229 bytes from 7665; the next offset is 7665 + 229 = 7894.
            return cachedStrings[210] ?? DecodeString(210, 7665, 229);
        }
        public static string GetString211()
        {
            return cachedStrings[211] ?? DecodeString(211, 7894, 80);
        }
        public static string GetString212()
        {
            return cachedStrings[212] ?? DecodeString(212, 7974, 68);
        }
        public static string GetString213()
        {
            return cachedStrings[213] ?? DecodeString(213, 8042, 59);
        }
        public static string GetString214()
        {
            return cachedStrings[214] ?? DecodeString(214, 8101, 90);
        }
        public static string GetString215()
        {
            return cachedStrings[215] ?? DecodeString(215, 8191, 55);
        }
        public static string GetString216()
        {
            return cachedStrings[216] ?? DecodeString(216, 8246, 134);
        }
        public static string GetString217()
        {
            return cachedStrings[217] ?? DecodeString(217, 8380, 84);
        }
        public static string GetString218()
        {
            return cachedStrings[218] ?? DecodeString(218, 8464, 158);
        }
        public static string GetString219()
        {
            return cachedStrings[219] ?? DecodeString(219, 8622, 116);
        }
        public static string GetString220()
        {
            return cachedStrings[220] ?? DecodeString(220, 8738, 247);
        }
        public static string GetString221()
        {
            return cachedStrings[221] ?? DecodeString(221, 8985, 122);
        }
        public static string GetString222()
        {
            return cachedStrings[222] ?? DecodeString(222, 9107, 109);
        }
        public static string GetString223()
        {
            return cachedStrings[223] ?? DecodeString(223, 9216, 66);
        }
        public static string GetString224()
        {
            return cachedStrings[224] ?? DecodeString(224, 9282, 89);
        }
        public static string GetString225()
        {
            return cachedStrings[225] ?? DecodeString(225, 9371, 73);
        }
        public static string GetString226()
        {
            return cachedStrings[226] ?? DecodeString(226, 9444, 37);
        }
        public static string GetString227()
        {
            return cachedStrings[227] ?? DecodeString(227, 9481, 80);
        }
        public static string GetString228()
        {
            return cachedStrings[228] ?? DecodeString(228, 9561, 88);
        }
        public static string GetString229()
        {
            // 267 bytes from 9649 to 9915, among the largest ranges; slot 230 starts at 9916.
            return cachedStrings[229] ?? DecodeString(229, 9649, 267);
        }
        public static string GetString230()
        {
            return cachedStrings[230] ?? DecodeString(230, 9916, 118);
        }
        public static string GetString231()
        {
            return cachedStrings[231] ?? DecodeString(231, 10034, 115);
        }
        public static string GetString232()
        {
            return cachedStrings[232] ?? DecodeString(232, 10149, 132);
        }
        public static string GetString233()
        {
            // 254 bytes, 10281 to 10534. Slot 234 follows at 10535.
            return cachedStrings[233] ?? DecodeString(233, 10281, 254);
        }
        public static string GetString234()
        {
            return cachedStrings[234] ?? DecodeString(234, 10535, 104);
        }
        public static string GetString235()
        {
            // The longest range in the table: 307 bytes, 10639 through 10945. A decoded string
            // here holds at most 307 chars, and fewer if any characters need more than one byte.
            return cachedStrings[235] ?? DecodeString(235, 10639, 307);
        }
        public static string GetString236()
        {
            return cachedStrings[236] ?? DecodeString(236, 10946, 111);
        }
        public static string GetString237()
        {
            // 305 bytes from 11057; 11057 + 305 = 11362 for slot 238.
            return cachedStrings[237] ?? DecodeString(237, 11057, 305);
        }
        public static string GetString238()
        {
            return cachedStrings[238] ?? DecodeString(238, 11362, 56);
        }
        public static string GetString239()
        {
            return cachedStrings[239] ?? DecodeString(239, 11418, 137);
        }
        public static string GetString240()
        {
            return cachedStrings[240] ?? DecodeString(240, 11555, 140);
        }
        public static string GetString241()
        {
            return cachedStrings[241] ?? DecodeString(241, 11695, 191);
        }
        public static string GetString242()
        {
            return cachedStrings[242] ?? DecodeString(242, 11886, 89);
        }
        public static string GetString243()
        {
            return cachedStrings[243] ?? DecodeString(243, 11975, 109);
        }
        public static string GetString244()
        {
            return cachedStrings[244] ?? DecodeString(244, 12084, 83);
        }
        public static string GetString245()
        {
            // 18 bytes, 12167 to 12184. Slot 246 starts at 12185.
            return cachedStrings[245] ?? DecodeString(245, 12167, 18);
        }
        public static string GetString246()
        {
            return cachedStrings[246] ?? DecodeString(246, 12185, 84);
        }
        public static string GetString247()
        {
            return cachedStrings[247] ?? DecodeString(247, 12269, 205);
        }
        public static string GetString248()
        {
            return cachedStrings[248] ?? DecodeString(248, 12474, 31);
        }
        public static string GetString249()
        {
            return cachedStrings[249] ?? DecodeString(249, 12505, 109);
        }
        public static string GetString250()
        {
            return cachedStrings[250] ?? DecodeString(250, 12614, 182);
        }
        public static string GetString251()
        {
            return cachedStrings[251] ?? DecodeString(251, 12796, 178);
        }
        public static string GetString252()
        {
            return cachedStrings[252] ?? DecodeString(252, 12974, 79);
        }
        public static string GetString253()
        {
            return cachedStrings[253] ?? DecodeString(253, 13053, 53);
        }
        public static string GetString254()
        {
            return cachedStrings[254] ?? DecodeString(254, 13106, 225);
        }
        public static string GetString255()
        {
            return cachedStrings[255] ?? DecodeString(255, 13331, 70);
        }
        public static string GetString256()
        {
            return cachedStrings[256] ?? DecodeString(256, 13401, 172);
        }
        public static string GetString257()
        {
            // 279 bytes from 13573 to 13851. Slot 258 begins at 13852.
            return cachedStrings[257] ?? DecodeString(257, 13573, 279);
        }
        public static string GetString258()
        {
            return cachedStrings[258] ?? DecodeString(258, 13852, 50);
        }
        public static string GetString259()
        {
            return cachedStrings[259] ?? DecodeString(259, 13902, 119);
        }
        public static string GetString260()
        {
            return cachedStrings[260] ?? DecodeString(260, 14021, 171);
        }
        public static string GetString261()
        {
            return cachedStrings[261] ?? DecodeString(261, 14192, 88);
        }
        public static string GetString262()
        {
            return cachedStrings[262] ?? DecodeString(262, 14280, 108);
        }
        public static string GetString263()
        {
            return cachedStrings[263] ?? DecodeString(263, 14388, 160);
        }
        public static string GetString264()
        {
            return cachedStrings[264] ?? DecodeString(264, 14548, 150);
        }
        public static string GetString265()
        {
            // 260 bytes, 14698 through 14957. 14698 + 260 = 14958 feeds slot 266.
            return cachedStrings[265] ?? DecodeString(265, 14698, 260);
        }
        public static string GetString266()
        {
            return cachedStrings[266] ?? DecodeString(266, 14958, 83);
        }
        public static string GetString267()
        {
            return cachedStrings[267] ?? DecodeString(267, 15041, 90);
        }
        public static string GetString268()
        {
            return cachedStrings[268] ?? DecodeString(268, 15131, 95);
        }
        public static string GetString269()
        {
            return cachedStrings[269] ?? DecodeString(269, 15226, 147);
        }
        public static string GetString270()
        {
            return cachedStrings[270] ?? DecodeString(270, 15373, 91);
        }
        public static string GetString271()
        {
            return cachedStrings[271] ?? DecodeString(271, 15464, 92);
        }
        public static string GetString272()
        {
            // Three bytes at 15556, between 92-byte and 68-byte neighbours. Slot 273 starts at
            // 15559.
            return cachedStrings[272] ?? DecodeString(272, 15556, 3);
        }
        public static string GetString273()
        {
            return cachedStrings[273] ?? DecodeString(273, 15559, 68);
        }
        public static string GetString274()
        {
            return cachedStrings[274] ?? DecodeString(274, 15627, 160);
        }
        public static string GetString275()
        {
            return cachedStrings[275] ?? DecodeString(275, 15787, 152);
        }
        public static string GetString276()
        {
            // 212 bytes from 15939; slot 277 starts at 15939 + 212 = 16151. From here on the
            // ranges are mostly short.
            return cachedStrings[276] ?? DecodeString(276, 15939, 212);
        }
        public static string GetString277()
        {
            return cachedStrings[277] ?? DecodeString(277, 16151, 30);
        }
        public static string GetString278()
        {
            return cachedStrings[278] ?? DecodeString(278, 16181, 5);
        }
        public static string GetString279()
        {
            return cachedStrings[279] ?? DecodeString(279, 16186, 21);
        }
        public static string GetString280()
        {
            // Slots 278, 280 and 282 each read 5 bytes, at 16181, 16207 and 16222. Each is
            // followed by a longer range, of 21, 10 and 10 bytes.
            return cachedStrings[280] ?? DecodeString(280, 16207, 5);
        }
        public static string GetString281()
        {
            return cachedStrings[281] ?? DecodeString(281, 16212, 10);
        }
        public static string GetString282()
        {
            return cachedStrings[282] ?? DecodeString(282, 16222, 5);
        }
        public static string GetString283()
        {
            return cachedStrings[283] ?? DecodeString(283, 16227, 10);
        }
        public static string GetString284()
        {
            return cachedStrings[284] ?? DecodeString(284, 16237, 15);
        }
        public static string GetString285()
        {
            return cachedStrings[285] ?? DecodeString(285, 16252, 12);
        }
        public static string GetString286()
        {
            return cachedStrings[286] ?? DecodeString(286, 16264, 13);
        }
        public static string GetString287()
        {
            return cachedStrings[287] ?? DecodeString(287, 16277, 10);
        }
        public static string GetString288()
        {
            return cachedStrings[288] ?? DecodeString(288, 16287, 12);
        }
        public static string GetString289()
        {
            return cachedStrings[289] ?? DecodeString(289, 16299, 11);
        }
        public static string GetString290()
        {
            return cachedStrings[290] ?? DecodeString(290, 16310, 14);
        }
        public static string GetString291()
        {
            return cachedStrings[291] ?? DecodeString(291, 16324, 23);
        }
        public static string GetString292()
        {
            return cachedStrings[292] ?? DecodeString(292, 16347, 13);
        }
        public static string GetString293()
        {
            return cachedStrings[293] ?? DecodeString(293, 16360, 16);
        }
        public static string GetString294()
        {
            // 16376 + 4 = 16380, where slot 295 reads 8 bytes.
            return cachedStrings[294] ?? DecodeString(294, 16376, 4);
        }
        public static string GetString295()
        {
            return cachedStrings[295] ?? DecodeString(295, 16380, 8);
        }
        public static string GetString296()
        {
            return cachedStrings[296] ?? DecodeString(296, 16388, 4);
        }
        public static string GetString297()
        {
            return cachedStrings[297] ?? DecodeString(297, 16392, 4);
        }
        public static string GetString298()
        {
            // Slots 296 through 299 are four consecutive 4-byte ranges, 16388 to 16403. Slot 300
            // then starts at 16404.
            return cachedStrings[298] ?? DecodeString(298, 16396, 4);
        }
        public static string GetString299()
        {
            return cachedStrings[299] ?? DecodeString(299, 16400, 4);
        }
        public static string GetString300()
        {
            // Three bytes at 16404. Slot 301 begins at 16407.
            return cachedStrings[300] ?? DecodeString(300, 16404, 3);
        }
        public static string GetString301()
        {
            return cachedStrings[301] ?? DecodeString(301, 16407, 8);
        }
        public static string GetString302()
        {
            return cachedStrings[302] ?? DecodeString(302, 16415, 8);
        }
        public static string GetString303()
        {
            return cachedStrings[303] ?? DecodeString(303, 16423, 6);
        }
        public static string GetString304()
        {
            return cachedStrings[304] ?? DecodeString(304, 16429, 5);
        }
        public static string GetString305()
        {
            // 53 bytes from 16434 to 16486, the longest range among the slots near it.
            return cachedStrings[305] ?? DecodeString(305, 16434, 53);
        }
        public static string GetString306()
        {
            return cachedStrings[306] ?? DecodeString(306, 16487, 7);
        }
        public static string GetString307()
        {
            return cachedStrings[307] ?? DecodeString(307, 16494, 11);
        }
        public static string GetString308()
        {
            return cachedStrings[308] ?? DecodeString(308, 16505, 10);
        }
        public static string GetString309()
        {
            return cachedStrings[309] ?? DecodeString(309, 16515, 6);
        }
        public static string GetString310()
        {
            return cachedStrings[310] ?? DecodeString(310, 16521, 11);
        }
        public static string GetString311()
        {
            return cachedStrings[311] ?? DecodeString(311, 16532, 4);
        }
        public static string GetString312()
        {
            return cachedStrings[312] ?? DecodeString(312, 16536, 13);
        }
        public static string GetString313()
        {
            return cachedStrings[313] ?? DecodeString(313, 16549, 7);
        }
        public static string GetString314()
        {
            return cachedStrings[314] ?? DecodeString(314, 16556, 14);
        }
        public static string GetString315()
        {
            return cachedStrings[315] ?? DecodeString(315, 16570, 14);
        }
        public static string GetString316()
        {
            return cachedStrings[316] ?? DecodeString(316, 16584, 13);
        }
        public static string GetString317()
        {
            return cachedStrings[317] ?? DecodeString(317, 16597, 11);
        }
        public static string GetString318()
        {
            return cachedStrings[318] ?? DecodeString(318, 16608, 11);
        }
        public static string GetString319()
        {
            return cachedStrings[319] ?? DecodeString(319, 16619, 9);
        }
        public static string GetString320()
        {
            return cachedStrings[320] ?? DecodeString(320, 16628, 5);
        }
        public static string GetString321()
        {
            return cachedStrings[321] ?? DecodeString(321, 16633, 15);
        }
        public static string GetString322()
        {
            return cachedStrings[322] ?? DecodeString(322, 16648, 9);
        }
        public static string GetString323()
        {
            return cachedStrings[323] ?? DecodeString(323, 16657, 15);
        }
        public static string GetString324()
        {
            return cachedStrings[324] ?? DecodeString(324, 16672, 10);
        }
        public static string GetString325()
        {
            return cachedStrings[325] ?? DecodeString(325, 16682, 8);
        }
        public static string GetString326()
        {
            // 50 bytes from 16690; 16690 + 50 = 16740 for slot 327, which reads 43 more.
            return cachedStrings[326] ?? DecodeString(326, 16690, 50);
        }
        public static string GetString327()
        {
            return cachedStrings[327] ?? DecodeString(327, 16740, 43);
        }
        public static string GetString328()
        {
            return cachedStrings[328] ?? DecodeString(328, 16783, 10);
        }
        public static string GetString329()
        {
            return cachedStrings[329] ?? DecodeString(329, 16793, 7);
        }
        public static string GetString330()
        {
            return cachedStrings[330] ?? DecodeString(330, 16800, 6);
        }
        public static string GetString331()
        {
            return cachedStrings[331] ?? DecodeString(331, 16806, 5);
        }
        public static string GetString332()
        {
            return cachedStrings[332] ?? DecodeString(332, 16811, 9);
        }
        public static string GetString333()
        {
            return cachedStrings[333] ?? DecodeString(333, 16820, 25);
        }
        public static string GetString334()
        {
            return cachedStrings[334] ?? DecodeString(334, 16845, 6);
        }
        public static string GetString335()
        {
            return cachedStrings[335] ?? DecodeString(335, 16851, 13);
        }
        public static string GetString336()
        {
            // Slots 336 and 337 each read 2 bytes, at 16864 and 16866. Slot 338 starts at 16868.
            return cachedStrings[336] ?? DecodeString(336, 16864, 2);
        }
        public static string GetString337()
        {
            return cachedStrings[337] ?? DecodeString(337, 16866, 2);
        }
        public static string GetString338()
        {
            return cachedStrings[338] ?? DecodeString(338, 16868, 4);
        }
        public static string GetString339()
        {
            return cachedStrings[339] ?? DecodeString(339, 16872, 4);
        }
        public static string GetString340()
        {
            return cachedStrings[340] ?? DecodeString(340, 16876, 4);
        }
        public static string GetString341()
        {
            // One byte at 16880. Slot 342 follows at 16881.
            return cachedStrings[341] ?? DecodeString(341, 16880, 1);
        }
        public static string GetString342()
        {
            return cachedStrings[342] ?? DecodeString(342, 16881, 9);
        }
        public static string GetString343()
        {
            return cachedStrings[343] ?? DecodeString(343, 16890, 18);
        }
        public static string GetString344()
        {
            return cachedStrings[344] ?? DecodeString(344, 16908, 12);
        }
        public static string GetString345()
        {
            // Slots 345 and 346 are adjacent single-byte ranges, 16920 and 16921. Each is cached
            // separately, even if the two bytes are equal.
            return cachedStrings[345] ?? DecodeString(345, 16920, 1);
        }
        public static string GetString346()
        {
            return cachedStrings[346] ?? DecodeString(346, 16921, 1);
        }
        public static string GetString347()
        {
            // 32 bytes, 16922 through 16953. Slot 348 begins at 16954.
            return cachedStrings[347] ?? DecodeString(347, 16922, 32);
        }
        public static string GetString348()
        {
            return cachedStrings[348] ?? DecodeString(348, 16954, 31);
        }
        public static string GetString349()
        {
            return cachedStrings[349] ?? DecodeString(349, 16985, 15);
        }
        public static string GetString350()
        {
            return cachedStrings[350] ?? DecodeString(350, 17000, 19);
        }
        public static string GetString351()
        {
            return cachedStrings[351] ?? DecodeString(351, 17019, 18);
        }
        public static string GetString352()
        {
            return cachedStrings[352] ?? DecodeString(352, 17037, 16);
        }
        public static string GetString353()
        {
            return cachedStrings[353] ?? DecodeString(353, 17053, 6);
        }
        public static string GetString354()
        {
            return cachedStrings[354] ?? DecodeString(354, 17059, 9);
        }
        public static string GetString355()
        {
            return cachedStrings[355] ?? DecodeString(355, 17068, 14);
        }
        public static string GetString356()
        {
            return cachedStrings[356] ?? DecodeString(356, 17082, 14);
        }
        public static string GetString357()
        {
            // Single byte at 17096; slot 358 follows at 17097.
            return cachedStrings[357] ?? DecodeString(357, 17096, 1);
        }
        public static string GetString358()
        {
            return cachedStrings[358] ?? DecodeString(358, 17097, 23);
        }
        public static string GetString359()
        {
            return cachedStrings[359] ?? DecodeString(359, 17120, 6);
        }
        public static string GetString360()
        {
            return cachedStrings[360] ?? DecodeString(360, 17126, 7);
        }
        public static string GetString361()
        {
            return cachedStrings[361] ?? DecodeString(361, 17133, 6);
        }
        public static string GetString362()
        {
            return cachedStrings[362] ?? DecodeString(362, 17139, 4);
        }
        public static string GetString363()
        {
            return cachedStrings[363] ?? DecodeString(363, 17143, 3);
        }
        public static string GetString364()
        {
            // Single byte at 17146, between a 3-byte range at 17143 and a 5-byte range at 17147.
            return cachedStrings[364] ?? DecodeString(364, 17146, 1);
        }
        public static string GetString365()
        {
            return cachedStrings[365] ?? DecodeString(365, 17147, 5);
        }
        public static string GetString366()
        {
            return cachedStrings[366] ?? DecodeString(366, 17152, 8);
        }
        public static string GetString367()
        {
            return cachedStrings[367] ?? DecodeString(367, 17160, 14);
        }
        public static string GetString368()
        {
            return cachedStrings[368] ?? DecodeString(368, 17174, 12);
        }
        public static string GetString369()
        {
            return cachedStrings[369] ?? DecodeString(369, 17186, 9);
        }
        public static string GetString370()
        {
            return cachedStrings[370] ?? DecodeString(370, 17195, 7);
        }
        public static string GetString371()
        {
            return cachedStrings[371] ?? DecodeString(371, 17202, 5);
        }
        public static string GetString372()
        {
            return cachedStrings[372] ?? DecodeString(372, 17207, 8);
        }
        public static string GetString373()
        {
            return cachedStrings[373] ?? DecodeString(373, 17215, 6);
        }
        public static string GetString374()
        {
            return cachedStrings[374] ?? DecodeString(374, 17221, 3);
        }
        public static string GetString375()
        {
            return cachedStrings[375] ?? DecodeString(375, 17224, 7);
        }
        public static string GetString376()
        {
            return cachedStrings[376] ?? DecodeString(376, 17231, 3);
        }
        public static string GetString377()
        {
            return cachedStrings[377] ?? DecodeString(377, 17234, 8);
        }
        public static string GetString378()
        {
            return cachedStrings[378] ?? DecodeString(378, 17242, 12);
        }
        public static string GetString379()
        {
            return cachedStrings[379] ?? DecodeString(379, 17254, 5);
        }
        public static string GetString380()
        {
            // Slots 380 to 382 each read 3 bytes, at 17259, 17262 and 17265. Slot 383 starts at
            // 17268.
            return cachedStrings[380] ?? DecodeString(380, 17259, 3);
        }
        public static string GetString381()
        {
            return cachedStrings[381] ?? DecodeString(381, 17262, 3);
        }
        public static string GetString382()
        {
            return cachedStrings[382] ?? DecodeString(382, 17265, 3);
        }
        public static string GetString383()
        {
            // Two bytes at 17268; 17268 + 2 = 17270 for slot 384.
            return cachedStrings[383] ?? DecodeString(383, 17268, 2);
        }
        public static string GetString384()
        {
            return cachedStrings[384] ?? DecodeString(384, 17270, 3);
        }
        public static string GetString385()
        {
            // The final range: 17273 + 9 = 17282. That is the smallest length encodedData can have
            // for every getter to succeed, and 385 is the highest index, which is why
            // cachedStrings needs 386 entries.
            return cachedStrings[385] ?? DecodeString(385, 17273, 9);
        }
    }
}
