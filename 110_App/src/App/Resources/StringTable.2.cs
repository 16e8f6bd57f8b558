/*
 * Returns strings by numeric id, one static getter per id from 23354 through 23674, with no id
 * skipped. Each getter reads Cache at its id and calls DecodeString only when that entry is null,
 * passing the id and two further numbers and returning whatever that call yields. The second
 * arguments chain: each equals the previous getter's second argument plus its third argument. Read
 * as a start and a size, the 321 calls therefore cover one unbroken range from 1398967 up to
 * 1408878, with no gaps or overlaps. No getter here writes to Cache or depends on another getter,
 * so they can be called in any order.
 */
namespace App.Resources {
    internal partial class StringTable {
        /// <summary>
        /// First getter of the run, for id 23354. Its second argument, 1398967, is where the chain
        /// of back-to-back spans begins. The number in the method name, the Cache index and the
        /// first argument are the same id. An edit must keep all three equal, or the lookup reads
        /// one slot while DecodeString receives a different id.
        /// </summary>
        public static string GetString23354() {
            // The ?? operator evaluates DecodeString only when Cache[23354] is null. A non-null
            // entry is returned as is, with no call. If DecodeString returns null, the getter
            // returns null. Nothing in this getter stores a result back into Cache. The null check
            // and the call are not atomic, so two threads that both read null here will each call
            // DecodeString.
            return Cache[23354] ?? DecodeString(23354, 1398967, 8);
        }
        /// <summary>
        /// Chaining rule, traced: the previous getter passed 1398967 and 8, and 1398967 + 8 =
        /// 1398975, which is this getter's second argument. Every getter follows this rule, so one
        /// call's third argument fixes the next call's second argument.
        /// </summary>
        public static string GetString23355() {
            return Cache[23355] ?? DecodeString(23355, 1398975, 13);
        }
        /// <summary>
        /// Starts at 1398975 + 13 = 1398988. With size 8 it hands 1398996 to GetString23357.
        /// </summary>
        public static string GetString23356() {
            return Cache[23356] ?? DecodeString(23356, 1398988, 8);
        }
        /// <summary>
        /// Ids 23354 through 23357 pass sizes 8, 13, 8, 13, but their starts differ (1398967,
        /// 1398975, 1398988, 1398996). Two getters with the same third argument therefore still
        /// name distinct spans that do not overlap.
        /// </summary>
        public static string GetString23357() {
            return Cache[23357] ?? DecodeString(23357, 1398996, 13);
        }
        /// <summary>
        /// 1398996 + 13 = 1399009 starts this span. Its size of 12 puts the next start at 1399021.
        /// </summary>
        public static string GetString23358() {
            return Cache[23358] ?? DecodeString(23358, 1399009, 12);
        }
        /// <summary>
        /// Sum check for a short stretch: from 1398967, the sizes 8, 13, 8, 13 and 12 add up to 54,
        /// and 1398967 + 54 = 1399021, this getter's start. Any start can be checked this way by
        /// adding the third arguments of all earlier getters to 1398967.
        /// </summary>
        public static string GetString23359() {
            return Cache[23359] ?? DecodeString(23359, 1399021, 16);
        }
        /// <summary>
        /// Takes 1399021 + 16 from GetString23359 to get 1399037. Adding 11 gives 1399048 for
        /// GetString23361.
        /// </summary>
        public static string GetString23360() {
            return Cache[23360] ?? DecodeString(23360, 1399037, 11);
        }
        public static string GetString23361() {
            return Cache[23361] ?? DecodeString(23361, 1399048, 20);
        }
        public static string GetString23362() {
            return Cache[23362] ?? DecodeString(23362, 1399068, 10);
        }
        public static string GetString23363() {
            return Cache[23363] ?? DecodeString(23363, 1399078, 17);
        }
        /// <summary>
        /// Two size-7 spans follow each other here: 1399095 to 1399102 for this id, then 1399102 to
        /// 1399109 for GetString23365.
        /// </summary>
        public static string GetString23364() {
            return Cache[23364] ?? DecodeString(23364, 1399095, 7);
        }
        public static string GetString23365() {
            return Cache[23365] ?? DecodeString(23365, 1399102, 7);
        }
        public static string GetString23366() {
            return Cache[23366] ?? DecodeString(23366, 1399109, 11);
        }
        public static string GetString23367() {
            return Cache[23367] ?? DecodeString(23367, 1399120, 9);
        }
        public static string GetString23368() {
            return Cache[23368] ?? DecodeString(23368, 1399129, 8);
        }
        public static string GetString23369() {
            return Cache[23369] ?? DecodeString(23369, 1399137, 17);
        }
        public static string GetString23370() {
            return Cache[23370] ?? DecodeString(23370, 1399154, 10);
        }
        public static string GetString23371() {
            return Cache[23371] ?? DecodeString(23371, 1399164, 11);
        }
        /// <summary>
        /// A size of 36 ends this span at 1399175 + 36 = 1399211, the start used by GetString23373.
        /// Changing this value without shifting every later start would make later spans overlap or
        /// leave holes.
        /// </summary>
        public static string GetString23372() {
            return Cache[23372] ?? DecodeString(23372, 1399175, 36);
        }
        /// <summary>
        /// A small span of 4, so the next start is 1399211 + 4 = 1399215. Size 4 also appears at
        /// ids 23400, 23519, 23520, 23540, 23644 and 23664.
        /// </summary>
        public static string GetString23373() {
            return Cache[23373] ?? DecodeString(23373, 1399211, 4);
        }
        /// <summary>
        /// Follows the size-4 span: 1399211 + 4 = 1399215. Its size of 18 leads to 1399233.
        /// </summary>
        public static string GetString23374() {
            return Cache[23374] ?? DecodeString(23374, 1399215, 18);
        }
        /// <summary>
        /// Size 5, also used at ids 23577 and 23585. 1399233 + 5 = 1399238, the start of
        /// GetString23376.
        /// </summary>
        public static string GetString23375() {
            return Cache[23375] ?? DecodeString(23375, 1399233, 5);
        }
        public static string GetString23376() {
            return Cache[23376] ?? DecodeString(23376, 1399238, 14);
        }
        public static string GetString23377() {
            return Cache[23377] ?? DecodeString(23377, 1399252, 11);
        }
        public static string GetString23378() {
            return Cache[23378] ?? DecodeString(23378, 1399263, 11);
        }
        public static string GetString23379() {
            return Cache[23379] ?? DecodeString(23379, 1399274, 8);
        }
        public static string GetString23380() {
            return Cache[23380] ?? DecodeString(23380, 1399282, 9);
        }
        public static string GetString23381() {
            return Cache[23381] ?? DecodeString(23381, 1399291, 8);
        }
        public static string GetString23382() {
            return Cache[23382] ?? DecodeString(23382, 1399299, 11);
        }
        public static string GetString23383() {
            return Cache[23383] ?? DecodeString(23383, 1399310, 15);
        }
        public static string GetString23384() {
            return Cache[23384] ?? DecodeString(23384, 1399325, 11);
        }
        public static string GetString23385() {
            return Cache[23385] ?? DecodeString(23385, 1399336, 22);
        }
        public static string GetString23386() {
            return Cache[23386] ?? DecodeString(23386, 1399358, 13);
        }
        public static string GetString23387() {
            return Cache[23387] ?? DecodeString(23387, 1399371, 7);
        }
        public static string GetString23388() {
            return Cache[23388] ?? DecodeString(23388, 1399378, 15);
        }
        public static string GetString23389() {
            return Cache[23389] ?? DecodeString(23389, 1399393, 11);
        }
        public static string GetString23390() {
            return Cache[23390] ?? DecodeString(23390, 1399404, 12);
        }
        public static string GetString23391() {
            return Cache[23391] ?? DecodeString(23391, 1399416, 16);
        }
        public static string GetString23392() {
            return Cache[23392] ?? DecodeString(23392, 1399432, 8);
        }
        public static string GetString23393() {
            return Cache[23393] ?? DecodeString(23393, 1399440, 10);
        }
        public static string GetString23394() {
            return Cache[23394] ?? DecodeString(23394, 1399450, 10);
        }
        public static string GetString23395() {
            return Cache[23395] ?? DecodeString(23395, 1399460, 8);
        }
        /// <summary>
        /// Largest third argument in the table, 222. This one getter moves the chain from 1399468
        /// to 1399690, about 2% of the 9911 units the whole run covers (1408878 − 1398967).
        /// </summary>
        public static string GetString23396() {
            return Cache[23396] ?? DecodeString(23396, 1399468, 222);
        }
        /// <summary>
        /// Resumes at 1399690 = 1399468 + 222, so the large span above is counted in full before
        /// the next one starts.
        /// </summary>
        public static string GetString23397() {
            return Cache[23397] ?? DecodeString(23397, 1399690, 16);
        }
        public static string GetString23398() {
            return Cache[23398] ?? DecodeString(23398, 1399706, 7);
        }
        public static string GetString23399() {
            return Cache[23399] ?? DecodeString(23399, 1399713, 13);
        }
        /// <summary>
        /// The id goes from 23399 to 23400 with nothing special at the step. Ids stay consecutive,
        /// one getter each, and the method suffix always matches the Cache index.
        /// </summary>
        public static string GetString23400() {
            return Cache[23400] ?? DecodeString(23400, 1399726, 4);
        }
        /// <summary>
        /// Picks up after the size-4 span of GetString23400: 1399726 + 4 = 1399730. Its size of 17
        /// gives 1399747.
        /// </summary>
        public static string GetString23401() {
            return Cache[23401] ?? DecodeString(23401, 1399730, 17);
        }
        public static string GetString23402() {
            return Cache[23402] ?? DecodeString(23402, 1399747, 9);
        }
        public static string GetString23403() {
            return Cache[23403] ?? DecodeString(23403, 1399756, 12);
        }
        public static string GetString23404() {
            return Cache[23404] ?? DecodeString(23404, 1399768, 8);
        }
        public static string GetString23405() {
            return Cache[23405] ?? DecodeString(23405, 1399776, 7);
        }
        /// <summary>
        /// 1399776 + 7 = 1399783 starts this span, and its size of 25 reaches 1399808.
        /// </summary>
        public static string GetString23406() {
            return Cache[23406] ?? DecodeString(23406, 1399783, 25);
        }
        public static string GetString23407() {
            return Cache[23407] ?? DecodeString(23407, 1399808, 13);
        }
        public static string GetString23408() {
            return Cache[23408] ?? DecodeString(23408, 1399821, 17);
        }
        public static string GetString23409() {
            return Cache[23409] ?? DecodeString(23409, 1399838, 12);
        }
        public static string GetString23410() {
            return Cache[23410] ?? DecodeString(23410, 1399850, 17);
        }
        public static string GetString23411() {
            return Cache[23411] ?? DecodeString(23411, 1399867, 7);
        }
        /// <summary>
        /// Same size as GetString23406, 25, but at a different start: 1399874 to 1399899.
        /// </summary>
        public static string GetString23412() {
            return Cache[23412] ?? DecodeString(23412, 1399874, 25);
        }
        /// <summary>
        /// All sizes from GetString23413 through GetString23445 lie between 23 and 52, longer than
        /// most sizes earlier in the table. The chaining rule does not change. This one covers
        /// 1399899 to 1399948.
        /// </summary>
        public static string GetString23413() {
            return Cache[23413] ?? DecodeString(23413, 1399899, 49);
        }
        public static string GetString23414() {
            return Cache[23414] ?? DecodeString(23414, 1399948, 27);
        }
        public static string GetString23415() {
            return Cache[23415] ?? DecodeString(23415, 1399975, 28);
        }
        public static string GetString23416() {
            return Cache[23416] ?? DecodeString(23416, 1400003, 27);
        }
        public static string GetString23417() {
            return Cache[23417] ?? DecodeString(23417, 1400030, 36);
        }
        public static string GetString23418() {
            return Cache[23418] ?? DecodeString(23418, 1400066, 35);
        }
        public static string GetString23419() {
            return Cache[23419] ?? DecodeString(23419, 1400101, 33);
        }
        public static string GetString23420() {
            return Cache[23420] ?? DecodeString(23420, 1400134, 42);
        }
        public static string GetString23421() {
            return Cache[23421] ?? DecodeString(23421, 1400176, 41);
        }
        public static string GetString23422() {
            return Cache[23422] ?? DecodeString(23422, 1400217, 51);
        }
        public static string GetString23423() {
            return Cache[23423] ?? DecodeString(23423, 1400268, 30);
        }
        public static string GetString23424() {
            return Cache[23424] ?? DecodeString(23424, 1400298, 27);
        }
        public static string GetString23425() {
            return Cache[23425] ?? DecodeString(23425, 1400325, 45);
        }
        public static string GetString23426() {
            return Cache[23426] ?? DecodeString(23426, 1400370, 52);
        }
        public static string GetString23427() {
            return Cache[23427] ?? DecodeString(23427, 1400422, 48);
        }
        /// <summary>
        /// 1400470 + 40 = 1400510, the start that GetString23429 passes with its size of 23.
        /// </summary>
        public static string GetString23428() {
            return Cache[23428] ?? DecodeString(23428, 1400470, 40);
        }
        public static string GetString23429() {
            return Cache[23429] ?? DecodeString(23429, 1400510, 23);
        }
        public static string GetString23430() {
            return Cache[23430] ?? DecodeString(23430, 1400533, 30);
        }
        public static string GetString23431() {
            return Cache[23431] ?? DecodeString(23431, 1400563, 43);
        }
        public static string GetString23432() {
            return Cache[23432] ?? DecodeString(23432, 1400606, 36);
        }
        public static string GetString23433() {
            return Cache[23433] ?? DecodeString(23433, 1400642, 24);
        }
        /// <summary>
        /// Check from the middle of the run: 1400666 + 50 = 1400716, the start of GetString23435.
        /// That getter's own 52 leads to 1400768 for GetString23436.
        /// </summary>
        public static string GetString23434() {
            return Cache[23434] ?? DecodeString(23434, 1400666, 50);
        }
        public static string GetString23435() {
            return Cache[23435] ?? DecodeString(23435, 1400716, 52);
        }
        public static string GetString23436() {
            return Cache[23436] ?? DecodeString(23436, 1400768, 28);
        }
        public static string GetString23437() {
            return Cache[23437] ?? DecodeString(23437, 1400796, 25);
        }
        public static string GetString23438() {
            return Cache[23438] ?? DecodeString(23438, 1400821, 41);
        }
        public static string GetString23439() {
            return Cache[23439] ?? DecodeString(23439, 1400862, 34);
        }
        /// <summary>
        /// Size 38 from 1400896 ends at 1400934, where GetString23441 begins.
        /// </summary>
        public static string GetString23440() {
            return Cache[23440] ?? DecodeString(23440, 1400896, 38);
        }
        public static string GetString23441() {
            return Cache[23441] ?? DecodeString(23441, 1400934, 31);
        }
        public static string GetString23442() {
            return Cache[23442] ?? DecodeString(23442, 1400965, 30);
        }
        public static string GetString23443() {
            return Cache[23443] ?? DecodeString(23443, 1400995, 47);
        }
        public static string GetString23444() {
            return Cache[23444] ?? DecodeString(23444, 1401042, 46);
        }
        public static string GetString23445() {
            return Cache[23445] ?? DecodeString(23445, 1401088, 39);
        }
        public static string GetString23446() {
            return Cache[23446] ?? DecodeString(23446, 1401127, 23);
        }
        public static string GetString23447() {
            return Cache[23447] ?? DecodeString(23447, 1401150, 26);
        }
        public static string GetString23448() {
            return Cache[23448] ?? DecodeString(23448, 1401176, 19);
        }
        /// <summary>
        /// 1401176 + 19 from GetString23448 gives this start, 1401195. Size 20 moves on to 1401215.
        /// </summary>
        public static string GetString23449() {
            return Cache[23449] ?? DecodeString(23449, 1401195, 20);
        }
        public static string GetString23450() {
            return Cache[23450] ?? DecodeString(23450, 1401215, 26);
        }
        public static string GetString23451() {
            return Cache[23451] ?? DecodeString(23451, 1401241, 24);
        }
        public static string GetString23452() {
            return Cache[23452] ?? DecodeString(23452, 1401265, 19);
        }
        /// <summary>
        /// A size of 10 after several between 19 and 28: 1401284 + 10 = 1401294.
        /// </summary>
        public static string GetString23453() {
            return Cache[23453] ?? DecodeString(23453, 1401284, 10);
        }
        public static string GetString23454() {
            return Cache[23454] ?? DecodeString(23454, 1401294, 28);
        }
        public static string GetString23455() {
            return Cache[23455] ?? DecodeString(23455, 1401322, 18);
        }
        public static string GetString23456() {
            return Cache[23456] ?? DecodeString(23456, 1401340, 18);
        }
        public static string GetString23457() {
            return Cache[23457] ?? DecodeString(23457, 1401358, 10);
        }
        public static string GetString23458() {
            return Cache[23458] ?? DecodeString(23458, 1401368, 34);
        }
        public static string GetString23459() {
            return Cache[23459] ?? DecodeString(23459, 1401402, 38);
        }
        public static string GetString23460() {
            return Cache[23460] ?? DecodeString(23460, 1401440, 73);
        }
        public static string GetString23461() {
            return Cache[23461] ?? DecodeString(23461, 1401513, 12);
        }
        public static string GetString23462() {
            return Cache[23462] ?? DecodeString(23462, 1401525, 7);
        }
        public static string GetString23463() {
            return Cache[23463] ?? DecodeString(23463, 1401532, 17);
        }
        /// <summary>
        /// 1401549 + 40 = 1401589, where the size-152 span of GetString23465 begins.
        /// </summary>
        public static string GetString23464() {
            return Cache[23464] ?? DecodeString(23464, 1401549, 40);
        }
        /// <summary>
        /// Second-largest size, 152. It is directly followed by 142 in GetString23466, and together
        /// they move the start from 1401589 to 1401883, a step of 294 across two ids.
        /// </summary>
        public static string GetString23465() {
            return Cache[23465] ?? DecodeString(23465, 1401589, 152);
        }
        /// <summary>
        /// Starts at 1401741 = 1401589 + 152. Its own size of 142 ends at 1401883.
        /// </summary>
        public static string GetString23466() {
            return Cache[23466] ?? DecodeString(23466, 1401741, 142);
        }
        public static string GetString23467() {
            return Cache[23467] ?? DecodeString(23467, 1401883, 28);
        }
        public static string GetString23468() {
            return Cache[23468] ?? DecodeString(23468, 1401911, 71);
        }
        /// <summary>
        /// 1401982 + 57 = 1402039, the start that GetString23470 uses.
        /// </summary>
        public static string GetString23469() {
            return Cache[23469] ?? DecodeString(23469, 1401982, 57);
        }
        public static string GetString23470() {
            return Cache[23470] ?? DecodeString(23470, 1402039, 22);
        }
        public static string GetString23471() {
            return Cache[23471] ?? DecodeString(23471, 1402061, 10);
        }
        public static string GetString23472() {
            return Cache[23472] ?? DecodeString(23472, 1402071, 11);
        }
        public static string GetString23473() {
            return Cache[23473] ?? DecodeString(23473, 1402082, 7);
        }
        public static string GetString23474() {
            return Cache[23474] ?? DecodeString(23474, 1402089, 7);
        }
        /// <summary>
        /// 1402096 + 126 = 1402222. The sizes just before this are 7 and 7 (ids 23473 and 23474),
        /// so a span's size has no link to its neighbours' sizes and must be read from each call.
        /// </summary>
        public static string GetString23475() {
            return Cache[23475] ?? DecodeString(23475, 1402096, 126);
        }
        public static string GetString23476() {
            return Cache[23476] ?? DecodeString(23476, 1402222, 41);
        }
        /// <summary>
        /// Consecutive sizes 65 and 63 (this getter and GetString23478) run from 1402263 through
        /// 1402328 to 1402391.
        /// </summary>
        public static string GetString23477() {
            return Cache[23477] ?? DecodeString(23477, 1402263, 65);
        }
        public static string GetString23478() {
            return Cache[23478] ?? DecodeString(23478, 1402328, 63);
        }
        public static string GetString23479() {
            return Cache[23479] ?? DecodeString(23479, 1402391, 51);
        }
        public static string GetString23480() {
            return Cache[23480] ?? DecodeString(23480, 1402442, 47);
        }
        public static string GetString23481() {
            return Cache[23481] ?? DecodeString(23481, 1402489, 31);
        }
        public static string GetString23482() {
            return Cache[23482] ?? DecodeString(23482, 1402520, 24);
        }
        public static string GetString23483() {
            return Cache[23483] ?? DecodeString(23483, 1402544, 20);
        }
        public static string GetString23484() {
            return Cache[23484] ?? DecodeString(23484, 1402564, 16);
        }
        public static string GetString23485() {
            return Cache[23485] ?? DecodeString(23485, 1402580, 18);
        }
        public static string GetString23486() {
            return Cache[23486] ?? DecodeString(23486, 1402598, 8);
        }
        public static string GetString23487() {
            return Cache[23487] ?? DecodeString(23487, 1402606, 8);
        }
        public static string GetString23488() {
            return Cache[23488] ?? DecodeString(23488, 1402614, 18);
        }
        public static string GetString23489() {
            return Cache[23489] ?? DecodeString(23489, 1402632, 15);
        }
        public static string GetString23490() {
            return Cache[23490] ?? DecodeString(23490, 1402647, 26);
        }
        public static string GetString23491() {
            return Cache[23491] ?? DecodeString(23491, 1402673, 16);
        }
        /// <summary>
        /// Size 6 takes the chain from 1402689 to 1402695.
        /// </summary>
        public static string GetString23492() {
            return Cache[23492] ?? DecodeString(23492, 1402689, 6);
        }
        public static string GetString23493() {
            return Cache[23493] ?? DecodeString(23493, 1402695, 30);
        }
        public static string GetString23494() {
            return Cache[23494] ?? DecodeString(23494, 1402725, 14);
        }
        public static string GetString23495() {
            return Cache[23495] ?? DecodeString(23495, 1402739, 16);
        }
        /// <summary>
        /// 1402755 + 30 = 1402785, the start of GetString23497.
        /// </summary>
        public static string GetString23496() {
            return Cache[23496] ?? DecodeString(23496, 1402755, 30);
        }
        public static string GetString23497() {
            return Cache[23497] ?? DecodeString(23497, 1402785, 15);
        }
        public static string GetString23498() {
            return Cache[23498] ?? DecodeString(23498, 1402800, 28);
        }
        public static string GetString23499() {
            return Cache[23499] ?? DecodeString(23499, 1402828, 48);
        }
        /// <summary>
        /// The id goes from 23499 to 23500. 1402828 + 48 = 1402876 starts this span, and its 16
        /// ends at 1402892.
        /// </summary>
        public static string GetString23500() {
            return Cache[23500] ?? DecodeString(23500, 1402876, 16);
        }
        public static string GetString23501() {
            return Cache[23501] ?? DecodeString(23501, 1402892, 14);
        }
        public static string GetString23502() {
            return Cache[23502] ?? DecodeString(23502, 1402906, 14);
        }
        public static string GetString23503() {
            return Cache[23503] ?? DecodeString(23503, 1402920, 38);
        }
        public static string GetString23504() {
            return Cache[23504] ?? DecodeString(23504, 1402958, 32);
        }
        public static string GetString23505() {
            return Cache[23505] ?? DecodeString(23505, 1402990, 14);
        }
        public static string GetString23506() {
            return Cache[23506] ?? DecodeString(23506, 1403004, 34);
        }
        public static string GetString23507() {
            return Cache[23507] ?? DecodeString(23507, 1403038, 11);
        }
        public static string GetString23508() {
            return Cache[23508] ?? DecodeString(23508, 1403049, 11);
        }
        public static string GetString23509() {
            return Cache[23509] ?? DecodeString(23509, 1403060, 16);
        }
        public static string GetString23510() {
            return Cache[23510] ?? DecodeString(23510, 1403076, 16);
        }
        public static string GetString23511() {
            return Cache[23511] ?? DecodeString(23511, 1403092, 8);
        }
        public static string GetString23512() {
            return Cache[23512] ?? DecodeString(23512, 1403100, 24);
        }
        public static string GetString23513() {
            return Cache[23513] ?? DecodeString(23513, 1403124, 52);
        }
        public static string GetString23514() {
            return Cache[23514] ?? DecodeString(23514, 1403176, 16);
        }
        public static string GetString23515() {
            return Cache[23515] ?? DecodeString(23515, 1403192, 40);
        }
        public static string GetString23516() {
            return Cache[23516] ?? DecodeString(23516, 1403232, 34);
        }
        public static string GetString23517() {
            return Cache[23517] ?? DecodeString(23517, 1403266, 14);
        }
        public static string GetString23518() {
            return Cache[23518] ?? DecodeString(23518, 1403280, 9);
        }
        /// <summary>
        /// Two size-4 spans in a row, 1403289 + 4 = 1403293 and then 1403293 + 4 = 1403297, which
        /// is where GetString23521 starts.
        /// </summary>
        public static string GetString23519() {
            return Cache[23519] ?? DecodeString(23519, 1403289, 4);
        }
        public static string GetString23520() {
            return Cache[23520] ?? DecodeString(23520, 1403293, 4);
        }
        /// <summary>
        /// Follows the pair of size-4 spans. Its size of 40 runs from 1403297 to 1403337.
        /// </summary>
        public static string GetString23521() {
            return Cache[23521] ?? DecodeString(23521, 1403297, 40);
        }
        public static string GetString23522() {
            return Cache[23522] ?? DecodeString(23522, 1403337, 33);
        }
        public static string GetString23523() {
            return Cache[23523] ?? DecodeString(23523, 1403370, 22);
        }
        /// <summary>
        /// 1403392 + 44 = 1403436, the start of GetString23525.
        /// </summary>
        public static string GetString23524() {
            return Cache[23524] ?? DecodeString(23524, 1403392, 44);
        }
        public static string GetString23525() {
            return Cache[23525] ?? DecodeString(23525, 1403436, 15);
        }
        public static string GetString23526() {
            return Cache[23526] ?? DecodeString(23526, 1403451, 18);
        }
        /// <summary>
        /// Size 75 from 1403469 ends at 1403544, where GetString23528 begins.
        /// </summary>
        public static string GetString23527() {
            return Cache[23527] ?? DecodeString(23527, 1403469, 75);
        }
        public static string GetString23528() {
            return Cache[23528] ?? DecodeString(23528, 1403544, 41);
        }
        /// <summary>
        /// 1403585 + 84 = 1403669. The size of 98 in GetString23530 then reaches 1403767.
        /// </summary>
        public static string GetString23529() {
            return Cache[23529] ?? DecodeString(23529, 1403585, 84);
        }
        public static string GetString23530() {
            return Cache[23530] ?? DecodeString(23530, 1403669, 98);
        }
        public static string GetString23531() {
            return Cache[23531] ?? DecodeString(23531, 1403767, 37);
        }
        public static string GetString23532() {
            return Cache[23532] ?? DecodeString(23532, 1403804, 23);
        }
        /// <summary>
        /// Size exactly 100, covering 1403827 to 1403927.
        /// </summary>
        public static string GetString23533() {
            return Cache[23533] ?? DecodeString(23533, 1403827, 100);
        }
        public static string GetString23534() {
            return Cache[23534] ?? DecodeString(23534, 1403927, 73);
        }
        /// <summary>
        /// 1403927 + 73 from GetString23534 gives 1404000, this getter's start. Size 31 ends at
        /// 1404031.
        /// </summary>
        public static string GetString23535() {
            return Cache[23535] ?? DecodeString(23535, 1404000, 31);
        }
        public static string GetString23536() {
            return Cache[23536] ?? DecodeString(23536, 1404031, 49);
        }
        /// <summary>
        /// Sizes of 100 or more occur only at ids 23396, 23465, 23466, 23475, 23533, 23537, 23649
        /// and 23650. This one spans 1404080 to 1404182.
        /// </summary>
        public static string GetString23537() {
            return Cache[23537] ?? DecodeString(23537, 1404080, 102);
        }
        public static string GetString23538() {
            return Cache[23538] ?? DecodeString(23538, 1404182, 94);
        }
        public static string GetString23539() {
            return Cache[23539] ?? DecodeString(23539, 1404276, 32);
        }
        public static string GetString23540() {
            return Cache[23540] ?? DecodeString(23540, 1404308, 4);
        }
        public static string GetString23541() {
            return Cache[23541] ?? DecodeString(23541, 1404312, 29);
        }
        public static string GetString23542() {
            return Cache[23542] ?? DecodeString(23542, 1404341, 23);
        }
        public static string GetString23543() {
            return Cache[23543] ?? DecodeString(23543, 1404364, 90);
        }
        /// <summary>
        /// 1404454 + 76 = 1404530, the start passed by GetString23545.
        /// </summary>
        public static string GetString23544() {
            return Cache[23544] ?? DecodeString(23544, 1404454, 76);
        }
        public static string GetString23545() {
            return Cache[23545] ?? DecodeString(23545, 1404530, 60);
        }
        public static string GetString23546() {
            return Cache[23546] ?? DecodeString(23546, 1404590, 25);
        }
        public static string GetString23547() {
            return Cache[23547] ?? DecodeString(23547, 1404615, 42);
        }
        public static string GetString23548() {
            return Cache[23548] ?? DecodeString(23548, 1404657, 48);
        }
        public static string GetString23549() {
            return Cache[23549] ?? DecodeString(23549, 1404705, 8);
        }
        public static string GetString23550() {
            return Cache[23550] ?? DecodeString(23550, 1404713, 25);
        }
        public static string GetString23551() {
            return Cache[23551] ?? DecodeString(23551, 1404738, 31);
        }
        public static string GetString23552() {
            return Cache[23552] ?? DecodeString(23552, 1404769, 17);
        }
        public static string GetString23553() {
            return Cache[23553] ?? DecodeString(23553, 1404786, 49);
        }
        /// <summary>
        /// Size 19 from 1404835 leads to 1404854 for GetString23555.
        /// </summary>
        public static string GetString23554() {
            return Cache[23554] ?? DecodeString(23554, 1404835, 19);
        }
        public static string GetString23555() {
            return Cache[23555] ?? DecodeString(23555, 1404854, 42);
        }
        public static string GetString23556() {
            return Cache[23556] ?? DecodeString(23556, 1404896, 44);
        }
        public static string GetString23557() {
            return Cache[23557] ?? DecodeString(23557, 1404940, 38);
        }
        public static string GetString23558() {
            return Cache[23558] ?? DecodeString(23558, 1404978, 81);
        }
        public static string GetString23559() {
            return Cache[23559] ?? DecodeString(23559, 1405059, 27);
        }
        public static string GetString23560() {
            return Cache[23560] ?? DecodeString(23560, 1405086, 27);
        }
        public static string GetString23561() {
            return Cache[23561] ?? DecodeString(23561, 1405113, 54);
        }
        public static string GetString23562() {
            return Cache[23562] ?? DecodeString(23562, 1405167, 57);
        }
        /// <summary>
        /// 1405224 + 72 = 1405296, where the size-10 span of GetString23564 begins.
        /// </summary>
        public static string GetString23563() {
            return Cache[23563] ?? DecodeString(23563, 1405224, 72);
        }
        public static string GetString23564() {
            return Cache[23564] ?? DecodeString(23564, 1405296, 10);
        }
        public static string GetString23565() {
            return Cache[23565] ?? DecodeString(23565, 1405306, 46);
        }
        public static string GetString23566() {
            return Cache[23566] ?? DecodeString(23566, 1405352, 31);
        }
        public static string GetString23567() {
            return Cache[23567] ?? DecodeString(23567, 1405383, 42);
        }
        /// <summary>
        /// Size 74 covers 1405425 to 1405499.
        /// </summary>
        public static string GetString23568() {
            return Cache[23568] ?? DecodeString(23568, 1405425, 74);
        }
        public static string GetString23569() {
            return Cache[23569] ?? DecodeString(23569, 1405499, 52);
        }
        public static string GetString23570() {
            return Cache[23570] ?? DecodeString(23570, 1405551, 54);
        }
        public static string GetString23571() {
            return Cache[23571] ?? DecodeString(23571, 1405605, 20);
        }
        public static string GetString23572() {
            return Cache[23572] ?? DecodeString(23572, 1405625, 30);
        }
        public static string GetString23573() {
            return Cache[23573] ?? DecodeString(23573, 1405655, 17);
        }
        public static string GetString23574() {
            return Cache[23574] ?? DecodeString(23574, 1405672, 28);
        }
        /// <summary>
        /// 1405700 + 13 = 1405713, the start of GetString23576.
        /// </summary>
        public static string GetString23575() {
            return Cache[23575] ?? DecodeString(23575, 1405700, 13);
        }
        public static string GetString23576() {
            return Cache[23576] ?? DecodeString(23576, 1405713, 23);
        }
        public static string GetString23577() {
            return Cache[23577] ?? DecodeString(23577, 1405736, 5);
        }
        /// <summary>
        /// Starts at 1405736 + 5 = 1405741 after the size-5 span of GetString23577, and its 26
        /// reaches 1405767.
        /// </summary>
        public static string GetString23578() {
            return Cache[23578] ?? DecodeString(23578, 1405741, 26);
        }
        public static string GetString23579() {
            return Cache[23579] ?? DecodeString(23579, 1405767, 31);
        }
        public static string GetString23580() {
            return Cache[23580] ?? DecodeString(23580, 1405798, 9);
        }
        public static string GetString23581() {
            return Cache[23581] ?? DecodeString(23581, 1405807, 24);
        }
        public static string GetString23582() {
            return Cache[23582] ?? DecodeString(23582, 1405831, 26);
        }
        /// <summary>
        /// Smallest size in the table, 1, so the next getter starts one unit later, at 1405858. No
        /// getter passes a size of 0, so no two getters share a start.
        /// </summary>
        public static string GetString23583() {
            return Cache[23583] ?? DecodeString(23583, 1405857, 1);
        }
        /// <summary>
        /// Starts at 1405858 = 1405857 + 1, right after the size-1 span.
        /// </summary>
        public static string GetString23584() {
            return Cache[23584] ?? DecodeString(23584, 1405858, 8);
        }
        public static string GetString23585() {
            return Cache[23585] ?? DecodeString(23585, 1405866, 5);
        }
        public static string GetString23586() {
            return Cache[23586] ?? DecodeString(23586, 1405871, 17);
        }
        public static string GetString23587() {
            return Cache[23587] ?? DecodeString(23587, 1405888, 26);
        }
        public static string GetString23588() {
            return Cache[23588] ?? DecodeString(23588, 1405914, 22);
        }
        public static string GetString23589() {
            return Cache[23589] ?? DecodeString(23589, 1405936, 21);
        }
        public static string GetString23590() {
            return Cache[23590] ?? DecodeString(23590, 1405957, 22);
        }
        public static string GetString23591() {
            return Cache[23591] ?? DecodeString(23591, 1405979, 25);
        }
        /// <summary>
        /// 1406004 + 12 = 1406016, where GetString23593 starts.
        /// </summary>
        public static string GetString23592() {
            return Cache[23592] ?? DecodeString(23592, 1406004, 12);
        }
        public static string GetString23593() {
            return Cache[23593] ?? DecodeString(23593, 1406016, 22);
        }
        public static string GetString23594() {
            return Cache[23594] ?? DecodeString(23594, 1406038, 13);
        }
        public static string GetString23595() {
            return Cache[23595] ?? DecodeString(23595, 1406051, 15);
        }
        public static string GetString23596() {
            return Cache[23596] ?? DecodeString(23596, 1406066, 18);
        }
        public static string GetString23597() {
            return Cache[23597] ?? DecodeString(23597, 1406084, 31);
        }
        public static string GetString23598() {
            return Cache[23598] ?? DecodeString(23598, 1406115, 14);
        }
        public static string GetString23599() {
            return Cache[23599] ?? DecodeString(23599, 1406129, 15);
        }
        /// <summary>
        /// Size 16 from 1406144 ends at 1406160.
        /// </summary>
        public static string GetString23600() {
            return Cache[23600] ?? DecodeString(23600, 1406144, 16);
        }
        public static string GetString23601() {
            return Cache[23601] ?? DecodeString(23601, 1406160, 15);
        }
        public static string GetString23602() {
            return Cache[23602] ?? DecodeString(23602, 1406175, 35);
        }
        public static string GetString23603() {
            return Cache[23603] ?? DecodeString(23603, 1406210, 14);
        }
        public static string GetString23604() {
            return Cache[23604] ?? DecodeString(23604, 1406224, 61);
        }
        public static string GetString23605() {
            return Cache[23605] ?? DecodeString(23605, 1406285, 17);
        }
        public static string GetString23606() {
            return Cache[23606] ?? DecodeString(23606, 1406302, 22);
        }
        public static string GetString23607() {
            return Cache[23607] ?? DecodeString(23607, 1406324, 37);
        }
        public static string GetString23608() {
            return Cache[23608] ?? DecodeString(23608, 1406361, 11);
        }
        public static string GetString23609() {
            return Cache[23609] ?? DecodeString(23609, 1406372, 10);
        }
        public static string GetString23610() {
            return Cache[23610] ?? DecodeString(23610, 1406382, 20);
        }
        public static string GetString23611() {
            return Cache[23611] ?? DecodeString(23611, 1406402, 21);
        }
        public static string GetString23612() {
            return Cache[23612] ?? DecodeString(23612, 1406423, 39);
        }
        public static string GetString23613() {
            return Cache[23613] ?? DecodeString(23613, 1406462, 23);
        }
        public static string GetString23614() {
            return Cache[23614] ?? DecodeString(23614, 1406485, 24);
        }
        /// <summary>
        /// 1406509 + 38 = 1406547, the start of GetString23616.
        /// </summary>
        public static string GetString23615() {
            return Cache[23615] ?? DecodeString(23615, 1406509, 38);
        }
        public static string GetString23616() {
            return Cache[23616] ?? DecodeString(23616, 1406547, 24);
        }
        public static string GetString23617() {
            return Cache[23617] ?? DecodeString(23617, 1406571, 8);
        }
        public static string GetString23618() {
            return Cache[23618] ?? DecodeString(23618, 1406579, 6);
        }
        /// <summary>
        /// Two size-28 spans follow each other: 1406585 to 1406613 here, then 1406613 to 1406641 in
        /// GetString23620.
        /// </summary>
        public static string GetString23619() {
            return Cache[23619] ?? DecodeString(23619, 1406585, 28);
        }
        public static string GetString23620() {
            return Cache[23620] ?? DecodeString(23620, 1406613, 28);
        }
        public static string GetString23621() {
            return Cache[23621] ?? DecodeString(23621, 1406641, 18);
        }
        public static string GetString23622() {
            return Cache[23622] ?? DecodeString(23622, 1406659, 50);
        }
        public static string GetString23623() {
            return Cache[23623] ?? DecodeString(23623, 1406709, 33);
        }
        public static string GetString23624() {
            return Cache[23624] ?? DecodeString(23624, 1406742, 35);
        }
        public static string GetString23625() {
            return Cache[23625] ?? DecodeString(23625, 1406777, 37);
        }
        /// <summary>
        /// GetString23626 through GetString23633 are eight consecutive ids whose sizes all lie
        /// between 74 and 90. Together they cover 1406814 to 1407470, a total of 75 + 88 + 86 + 74
        /// + 79 + 90 + 88 + 76 = 656.
        /// </summary>
        public static string GetString23626() {
            return Cache[23626] ?? DecodeString(23626, 1406814, 75);
        }
        public static string GetString23627() {
            return Cache[23627] ?? DecodeString(23627, 1406889, 88);
        }
        public static string GetString23628() {
            return Cache[23628] ?? DecodeString(23628, 1406977, 86);
        }
        public static string GetString23629() {
            return Cache[23629] ?? DecodeString(23629, 1407063, 74);
        }
        public static string GetString23630() {
            return Cache[23630] ?? DecodeString(23630, 1407137, 79);
        }
        public static string GetString23631() {
            return Cache[23631] ?? DecodeString(23631, 1407216, 90);
        }
        public static string GetString23632() {
            return Cache[23632] ?? DecodeString(23632, 1407306, 88);
        }
        public static string GetString23633() {
            return Cache[23633] ?? DecodeString(23633, 1407394, 76);
        }
        public static string GetString23634() {
            return Cache[23634] ?? DecodeString(23634, 1407470, 38);
        }
        public static string GetString23635() {
            return Cache[23635] ?? DecodeString(23635, 1407508, 40);
        }
        /// <summary>
        /// After those eight larger spans the sizes drop back: 1407548 + 16 = 1407564.
        /// </summary>
        public static string GetString23636() {
            return Cache[23636] ?? DecodeString(23636, 1407548, 16);
        }
        public static string GetString23637() {
            return Cache[23637] ?? DecodeString(23637, 1407564, 13);
        }
        public static string GetString23638() {
            return Cache[23638] ?? DecodeString(23638, 1407577, 16);
        }
        public static string GetString23639() {
            return Cache[23639] ?? DecodeString(23639, 1407593, 15);
        }
        public static string GetString23640() {
            return Cache[23640] ?? DecodeString(23640, 1407608, 14);
        }
        public static string GetString23641() {
            return Cache[23641] ?? DecodeString(23641, 1407622, 12);
        }
        /// <summary>
        /// 1407634 + 30 = 1407664, the start of GetString23643.
        /// </summary>
        public static string GetString23642() {
            return Cache[23642] ?? DecodeString(23642, 1407634, 30);
        }
        public static string GetString23643() {
            return Cache[23643] ?? DecodeString(23643, 1407664, 16);
        }
        public static string GetString23644() {
            return Cache[23644] ?? DecodeString(23644, 1407680, 4);
        }
        public static string GetString23645() {
            return Cache[23645] ?? DecodeString(23645, 1407684, 14);
        }
        public static string GetString23646() {
            return Cache[23646] ?? DecodeString(23646, 1407698, 24);
        }
        public static string GetString23647() {
            return Cache[23647] ?? DecodeString(23647, 1407722, 27);
        }
        /// <summary>
        /// 1407749 + 6 = 1407755, where the size-151 span of GetString23649 begins.
        /// </summary>
        public static string GetString23648() {
            return Cache[23648] ?? DecodeString(23648, 1407749, 6);
        }
        /// <summary>
        /// Three large sizes in a row, 151, 112 and 98, add up to 361. They move the start from
        /// 1407755 to 1408116 for GetString23652.
        /// </summary>
        public static string GetString23649() {
            return Cache[23649] ?? DecodeString(23649, 1407755, 151);
        }
        public static string GetString23650() {
            return Cache[23650] ?? DecodeString(23650, 1407906, 112);
        }
        public static string GetString23651() {
            return Cache[23651] ?? DecodeString(23651, 1408018, 98);
        }
        public static string GetString23652() {
            return Cache[23652] ?? DecodeString(23652, 1408116, 8);
        }
        /// <summary>
        /// 1408116 + 8 = 1408124 starts this span, and its size of 6 ends at 1408130.
        /// </summary>
        public static string GetString23653() {
            return Cache[23653] ?? DecodeString(23653, 1408124, 6);
        }
        public static string GetString23654() {
            return Cache[23654] ?? DecodeString(23654, 1408130, 12);
        }
        public static string GetString23655() {
            return Cache[23655] ?? DecodeString(23655, 1408142, 15);
        }
        public static string GetString23656() {
            return Cache[23656] ?? DecodeString(23656, 1408157, 31);
        }
        /// <summary>
        /// Size 72 from 1408188 reaches 1408260.
        /// </summary>
        public static string GetString23657() {
            return Cache[23657] ?? DecodeString(23657, 1408188, 72);
        }
        public static string GetString23658() {
            return Cache[23658] ?? DecodeString(23658, 1408260, 53);
        }
        public static string GetString23659() {
            return Cache[23659] ?? DecodeString(23659, 1408313, 64);
        }
        public static string GetString23660() {
            return Cache[23660] ?? DecodeString(23660, 1408377, 43);
        }
        /// <summary>
        /// 1408420 + 83 = 1408503, the start of GetString23662.
        /// </summary>
        public static string GetString23661() {
            return Cache[23661] ?? DecodeString(23661, 1408420, 83);
        }
        public static string GetString23662() {
            return Cache[23662] ?? DecodeString(23662, 1408503, 42);
        }
        public static string GetString23663() {
            return Cache[23663] ?? DecodeString(23663, 1408545, 40);
        }
        public static string GetString23664() {
            return Cache[23664] ?? DecodeString(23664, 1408585, 4);
        }
        public static string GetString23665() {
            return Cache[23665] ?? DecodeString(23665, 1408589, 13);
        }
        public static string GetString23666() {
            return Cache[23666] ?? DecodeString(23666, 1408602, 16);
        }
        public static string GetString23667() {
            return Cache[23667] ?? DecodeString(23667, 1408618, 15);
        }
        /// <summary>
        /// Two size-12 spans follow each other: 1408633 to 1408645 here, then 1408645 to 1408657 in
        /// GetString23669.
        /// </summary>
        public static string GetString23668() {
            return Cache[23668] ?? DecodeString(23668, 1408633, 12);
        }
        public static string GetString23669() {
            return Cache[23669] ?? DecodeString(23669, 1408645, 12);
        }
        public static string GetString23670() {
            return Cache[23670] ?? DecodeString(23670, 1408657, 15);
        }
        public static string GetString23671() {
            return Cache[23671] ?? DecodeString(23671, 1408672, 42);
        }
        /// <summary>
        /// 1408714 + 70 = 1408784, and GetString23673 then adds 58 to reach 1408842.
        /// </summary>
        public static string GetString23672() {
            return Cache[23672] ?? DecodeString(23672, 1408714, 70);
        }
        public static string GetString23673() {
            return Cache[23673] ?? DecodeString(23673, 1408784, 58);
        }
        /// <summary>
        /// Last getter of the run. 1408842 + 36 = 1408878 is the end of the covered range, 9911
        /// units past the first start, 1398967. All arguments are int literals, and every start
        /// plus size here stays far below int.MaxValue. A getter added after this one keeps the
        /// chain unbroken only if it starts at 1408878.
        /// </summary>
        public static string GetString23674() {
            return Cache[23674] ?? DecodeString(23674, 1408842, 36);
        }
    }
}
