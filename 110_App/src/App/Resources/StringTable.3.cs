/*
 * Returns strings by number through one static accessor per number. Each accessor returns Cache at
 * that number when the entry is not null, and otherwise calls ReadString with the number and two
 * more integers. In every accessor, the number in the method name, the Cache subscript and the
 * first argument of ReadString agree. The second argument of each call equals the previous call's
 * second argument plus its third, so the 132 calls tile one unbroken run from 1436036 to 1445120,
 * with no gaps or overlaps.
 */
namespace App.Resources
{
    internal partial class StringTable
    {
        /// <summary>
        /// Cache[24316] is read first, and only a null entry leads to ReadString(24316, 1436036,
        /// 97). Since 1436036 + 97 = 1436133, the range ends exactly where GetString24317 starts.
        /// </summary>
        public static string GetString24316()
        {
            // Cache and ReadString are used without an instance, so they are static and shared by
            // every accessor. The subscript and the first argument must both equal 24316.
            return Cache[24316] ?? ReadString(24316, 1436036, 97);
        }

        public static string GetString24317()
        {
            // The ?? operator evaluates ReadString only when Cache[24317] is null, so a non-null
            // cached value is returned without 1436133 or 91 being used.
            return Cache[24317] ?? ReadString(24317, 1436133, 91);
        }

        /// <summary>
        /// At 123 this is the widest range among these accessors: 1436224 + 123 = 1436347, the
        /// start that GetString24319 passes.
        /// </summary>
        public static string GetString24318()
        {
            return Cache[24318] ?? ReadString(24318, 1436224, 123);
        }

        /// <summary>
        /// 1436347 + 118 = 1436465 feeds GetString24320, so changing 118 alone would leave a gap or
        /// an overlap with that neighbour.
        /// </summary>
        public static string GetString24319()
        {
            return Cache[24319] ?? ReadString(24319, 1436347, 118);
        }

        public static string GetString24320()
        {
            return Cache[24320] ?? ReadString(24320, 1436465, 77);
        }

        /// <summary>
        /// 1436542 + 116 = 1436658 for GetString24322. Nothing in these accessors checks the chain,
        /// so it holds only while every pair of literals is kept in step.
        /// </summary>
        public static string GetString24321()
        {
            return Cache[24321] ?? ReadString(24321, 1436542, 116);
        }

        /// <summary>
        /// 1436658 + 86 = 1436744 for GetString24323. While its Cache entry is non-null, a call
        /// returns that entry and never reaches ReadString.
        /// </summary>
        public static string GetString24322()
        {
            return Cache[24322] ?? ReadString(24322, 1436658, 86);
        }

        public static string GetString24323()
        {
            return Cache[24323] ?? ReadString(24323, 1436744, 81);
        }

        public static string GetString24324()
        {
            return Cache[24324] ?? ReadString(24324, 1436825, 91);
        }

        /// <summary>
        /// 77 appears here and in GetString24320, 24327, 24328, 24331 and 24333. Here 1436916 + 77
        /// = 1436993, the start for GetString24326.
        /// </summary>
        public static string GetString24325()
        {
            return Cache[24325] ?? ReadString(24325, 1436916, 77);
        }

        public static string GetString24326()
        {
            return Cache[24326] ?? ReadString(24326, 1436993, 109);
        }

        public static string GetString24327()
        {
            return Cache[24327] ?? ReadString(24327, 1437102, 77);
        }

        /// <summary>
        /// Equal spans sit back to back: GetString24327 covers 1437102 to 1437179 and this accessor
        /// covers 1437179 to 1437256, 77 each.
        /// </summary>
        public static string GetString24328()
        {
            return Cache[24328] ?? ReadString(24328, 1437179, 77);
        }

        public static string GetString24329()
        {
            return Cache[24329] ?? ReadString(24329, 1437256, 111);
        }

        /// <summary>
        /// 1437367 + 103 = 1437470 for GetString24331. Each accessor reads only its own Cache slot,
        /// so filling one entry changes no other accessor's path.
        /// </summary>
        public static string GetString24330()
        {
            return Cache[24330] ?? ReadString(24330, 1437367, 103);
        }

        public static string GetString24331()
        {
            return Cache[24331] ?? ReadString(24331, 1437470, 77);
        }

        /// <summary>
        /// 1437547 + 120 = 1437667, the start of GetString24333. Every third argument is positive,
        /// so the second argument rises strictly from one accessor to the next.
        /// </summary>
        public static string GetString24332()
        {
            return Cache[24332] ?? ReadString(24332, 1437547, 120);
        }

        public static string GetString24333()
        {
            return Cache[24333] ?? ReadString(24333, 1437667, 77);
        }

        public static string GetString24334()
        {
            return Cache[24334] ?? ReadString(24334, 1437744, 105);
        }

        public static string GetString24335()
        {
            return Cache[24335] ?? ReadString(24335, 1437849, 102);
        }

        /// <summary>
        /// 1437951 + 98 = 1438049 for GetString24337. Seven accessors pass 98: 24336, 24340, 24345,
        /// 24351, 24375, 24381 and 24445.
        /// </summary>
        public static string GetString24336()
        {
            return Cache[24336] ?? ReadString(24336, 1437951, 98);
        }

        public static string GetString24337()
        {
            return Cache[24337] ?? ReadString(24337, 1438049, 83);
        }

        public static string GetString24338()
        {
            return Cache[24338] ?? ReadString(24338, 1438132, 106);
        }

        /// <summary>
        /// 1438238 + 72 = 1438310 for GetString24340. 72 returns as the third argument of several
        /// later accessors.
        /// </summary>
        public static string GetString24339()
        {
            return Cache[24339] ?? ReadString(24339, 1438238, 72);
        }

        public static string GetString24340()
        {
            return Cache[24340] ?? ReadString(24340, 1438310, 98);
        }

        public static string GetString24341()
        {
            return Cache[24341] ?? ReadString(24341, 1438408, 91);
        }

        public static string GetString24342()
        {
            return Cache[24342] ?? ReadString(24342, 1438499, 89);
        }

        public static string GetString24343()
        {
            return Cache[24343] ?? ReadString(24343, 1438588, 97);
        }

        /// <summary>
        /// 1438685 + 99 = 1438784 for GetString24345. 99 is also passed by GetString24365, 24366,
        /// 24442 and 24446.
        /// </summary>
        public static string GetString24344()
        {
            return Cache[24344] ?? ReadString(24344, 1438685, 99);
        }

        public static string GetString24345()
        {
            return Cache[24345] ?? ReadString(24345, 1438784, 98);
        }

        public static string GetString24346()
        {
            return Cache[24346] ?? ReadString(24346, 1438882, 72);
        }

        public static string GetString24347()
        {
            return Cache[24347] ?? ReadString(24347, 1438954, 110);
        }

        /// <summary>
        /// GetString24348 and GetString24349 both pass 72, which gives equal adjacent ranges:
        /// 1439064 to 1439136 and 1439136 to 1439208.
        /// </summary>
        public static string GetString24348()
        {
            return Cache[24348] ?? ReadString(24348, 1439064, 72);
        }

        public static string GetString24349()
        {
            return Cache[24349] ?? ReadString(24349, 1439136, 72);
        }

        public static string GetString24350()
        {
            return Cache[24350] ?? ReadString(24350, 1439208, 106);
        }

        public static string GetString24351()
        {
            return Cache[24351] ?? ReadString(24351, 1439314, 98);
        }

        public static string GetString24352()
        {
            return Cache[24352] ?? ReadString(24352, 1439412, 72);
        }

        /// <summary>
        /// 1439484 + 115 = 1439599, where GetString24354 starts with a span of 72.
        /// </summary>
        public static string GetString24353()
        {
            return Cache[24353] ?? ReadString(24353, 1439484, 115);
        }

        public static string GetString24354()
        {
            return Cache[24354] ?? ReadString(24354, 1439599, 72);
        }

        public static string GetString24355()
        {
            return Cache[24355] ?? ReadString(24355, 1439671, 100);
        }

        public static string GetString24356()
        {
            return Cache[24356] ?? ReadString(24356, 1439771, 97);
        }

        /// <summary>
        /// 1439868 + 93 = 1439961 for GetString24358, whose span of 78 then reaches 1440039.
        /// </summary>
        public static string GetString24357()
        {
            return Cache[24357] ?? ReadString(24357, 1439868, 93);
        }

        public static string GetString24358()
        {
            return Cache[24358] ?? ReadString(24358, 1439961, 78);
        }

        public static string GetString24359()
        {
            return Cache[24359] ?? ReadString(24359, 1440039, 104);
        }

        /// <summary>
        /// 1440143 + 95 = 1440238 for GetString24361. No accessor calls another, because each
        /// carries its own start rather than computing it.
        /// </summary>
        public static string GetString24360()
        {
            return Cache[24360] ?? ReadString(24360, 1440143, 95);
        }

        public static string GetString24361()
        {
            return Cache[24361] ?? ReadString(24361, 1440238, 90);
        }

        public static string GetString24362()
        {
            return Cache[24362] ?? ReadString(24362, 1440328, 101);
        }

        public static string GetString24363()
        {
            return Cache[24363] ?? ReadString(24363, 1440429, 86);
        }

        public static string GetString24364()
        {
            return Cache[24364] ?? ReadString(24364, 1440515, 100);
        }

        public static string GetString24365()
        {
            return Cache[24365] ?? ReadString(24365, 1440615, 99);
        }

        public static string GetString24366()
        {
            return Cache[24366] ?? ReadString(24366, 1440714, 99);
        }

        /// <summary>
        /// The spans 99, 99 and 100 of GetString24365 through this accessor cover 1440615 to
        /// 1440913, which is 298 positions, and end where GetString24368 starts.
        /// </summary>
        public static string GetString24367()
        {
            return Cache[24367] ?? ReadString(24367, 1440813, 100);
        }

        public static string GetString24368()
        {
            return Cache[24368] ?? ReadString(24368, 1440913, 72);
        }

        public static string GetString24369()
        {
            return Cache[24369] ?? ReadString(24369, 1440985, 111);
        }

        public static string GetString24370()
        {
            return Cache[24370] ?? ReadString(24370, 1441096, 81);
        }

        public static string GetString24371()
        {
            return Cache[24371] ?? ReadString(24371, 1441177, 76);
        }

        public static string GetString24372()
        {
            return Cache[24372] ?? ReadString(24372, 1441253, 86);
        }

        public static string GetString24373()
        {
            return Cache[24373] ?? ReadString(24373, 1441339, 104);
        }

        public static string GetString24374()
        {
            return Cache[24374] ?? ReadString(24374, 1441443, 101);
        }

        /// <summary>
        /// 1441544 + 98 = 1441642 for GetString24376. The ranges follow the order of the accessor
        /// numbers, since each higher number starts later.
        /// </summary>
        public static string GetString24375()
        {
            return Cache[24375] ?? ReadString(24375, 1441544, 98);
        }

        public static string GetString24376()
        {
            return Cache[24376] ?? ReadString(24376, 1441642, 93);
        }

        public static string GetString24377()
        {
            return Cache[24377] ?? ReadString(24377, 1441735, 89);
        }

        public static string GetString24378()
        {
            return Cache[24378] ?? ReadString(24378, 1441824, 94);
        }

        public static string GetString24379()
        {
            return Cache[24379] ?? ReadString(24379, 1441918, 95);
        }

        public static string GetString24380()
        {
            return Cache[24380] ?? ReadString(24380, 1442013, 94);
        }

        public static string GetString24381()
        {
            return Cache[24381] ?? ReadString(24381, 1442107, 98);
        }

        public static string GetString24382()
        {
            return Cache[24382] ?? ReadString(24382, 1442205, 110);
        }

        /// <summary>
        /// This is the last long range before the spans shrink: 1442315 + 104 = 1442419, where
        /// GetString24384 starts with a span of only 16.
        /// </summary>
        public static string GetString24383()
        {
            return Cache[24383] ?? ReadString(24383, 1442315, 104);
        }

        /// <summary>
        /// 1442419 + 16 = 1442435 feeds GetString24385. From here through GetString24414, no third
        /// argument exceeds 71.
        /// </summary>
        public static string GetString24384()
        {
            return Cache[24384] ?? ReadString(24384, 1442419, 16);
        }

        /// <summary>
        /// At 6, this range (1442435 to 1442441) ties with GetString24406 for the narrowest among
        /// these accessors.
        /// </summary>
        public static string GetString24385()
        {
            return Cache[24385] ?? ReadString(24385, 1442435, 6);
        }

        public static string GetString24386()
        {
            return Cache[24386] ?? ReadString(24386, 1442441, 49);
        }

        public static string GetString24387()
        {
            return Cache[24387] ?? ReadString(24387, 1442490, 59);
        }

        public static string GetString24388()
        {
            return Cache[24388] ?? ReadString(24388, 1442549, 46);
        }

        /// <summary>
        /// This accessor and GetString24388 both pass 46, spanning 1442549 to 1442595 and 1442595
        /// to 1442641.
        /// </summary>
        public static string GetString24389()
        {
            return Cache[24389] ?? ReadString(24389, 1442595, 46);
        }

        public static string GetString24390()
        {
            return Cache[24390] ?? ReadString(24390, 1442641, 28);
        }

        public static string GetString24391()
        {
            return Cache[24391] ?? ReadString(24391, 1442669, 58);
        }

        /// <summary>
        /// 1442727 + 71 = 1442798. This is the widest span between GetString24384 and
        /// GetString24414.
        /// </summary>
        public static string GetString24392()
        {
            return Cache[24392] ?? ReadString(24392, 1442727, 71);
        }

        public static string GetString24393()
        {
            return Cache[24393] ?? ReadString(24393, 1442798, 15);
        }

        /// <summary>
        /// After the 15 of GetString24393, this accessor's 7 gives 1442813 + 7 = 1442820, the start
        /// of GetString24395.
        /// </summary>
        public static string GetString24394()
        {
            return Cache[24394] ?? ReadString(24394, 1442813, 7);
        }

        public static string GetString24395()
        {
            return Cache[24395] ?? ReadString(24395, 1442820, 33);
        }

        public static string GetString24396()
        {
            return Cache[24396] ?? ReadString(24396, 1442853, 19);
        }

        public static string GetString24397()
        {
            return Cache[24397] ?? ReadString(24397, 1442872, 13);
        }

        public static string GetString24398()
        {
            return Cache[24398] ?? ReadString(24398, 1442885, 10);
        }

        public static string GetString24399()
        {
            return Cache[24399] ?? ReadString(24399, 1442895, 16);
        }

        public static string GetString24400()
        {
            return Cache[24400] ?? ReadString(24400, 1442911, 12);
        }

        /// <summary>
        /// The short spans 12 and 11 of GetString24400 and this accessor run from 1442911 to
        /// 1442934, where GetString24402 jumps to 70.
        /// </summary>
        public static string GetString24401()
        {
            return Cache[24401] ?? ReadString(24401, 1442923, 11);
        }

        public static string GetString24402()
        {
            return Cache[24402] ?? ReadString(24402, 1442934, 70);
        }

        /// <summary>
        /// 1443004 + 8 = 1443012. GetString24404 and GetString24405 then extend this by 29 each, to
        /// 1443070.
        /// </summary>
        public static string GetString24403()
        {
            return Cache[24403] ?? ReadString(24403, 1443004, 8);
        }

        public static string GetString24404()
        {
            return Cache[24404] ?? ReadString(24404, 1443012, 29);
        }

        public static string GetString24405()
        {
            return Cache[24405] ?? ReadString(24405, 1443041, 29);
        }

        /// <summary>
        /// This is the second range six wide, 1443070 to 1443076. ReadString receives these numbers
        /// only while Cache[24406] is null.
        /// </summary>
        public static string GetString24406()
        {
            return Cache[24406] ?? ReadString(24406, 1443070, 6);
        }

        public static string GetString24407()
        {
            return Cache[24407] ?? ReadString(24407, 1443076, 27);
        }

        public static string GetString24408()
        {
            return Cache[24408] ?? ReadString(24408, 1443103, 12);
        }

        public static string GetString24409()
        {
            return Cache[24409] ?? ReadString(24409, 1443115, 48);
        }

        public static string GetString24410()
        {
            return Cache[24410] ?? ReadString(24410, 1443163, 56);
        }

        public static string GetString24411()
        {
            return Cache[24411] ?? ReadString(24411, 1443219, 31);
        }

        public static string GetString24412()
        {
            return Cache[24412] ?? ReadString(24412, 1443250, 52);
        }

        /// <summary>
        /// 1443302 + 39 = 1443341 for GetString24414, whose span of 60 reaches 1443401.
        /// </summary>
        public static string GetString24413()
        {
            return Cache[24413] ?? ReadString(24413, 1443302, 39);
        }

        public static string GetString24414()
        {
            return Cache[24414] ?? ReadString(24414, 1443341, 60);
        }

        /// <summary>
        /// 1443401 + 76 = 1443477 for GetString24416. 76 is the widest span from GetString24384 to
        /// GetString24429.
        /// </summary>
        public static string GetString24415()
        {
            return Cache[24415] ?? ReadString(24415, 1443401, 76);
        }

        public static string GetString24416()
        {
            return Cache[24416] ?? ReadString(24416, 1443477, 44);
        }

        public static string GetString24417()
        {
            return Cache[24417] ?? ReadString(24417, 1443521, 48);
        }

        public static string GetString24418()
        {
            return Cache[24418] ?? ReadString(24418, 1443569, 42);
        }

        /// <summary>
        /// 1443611 + 32 = 1443643 for GetString24420. 32 is also the span of GetString24424.
        /// </summary>
        public static string GetString24419()
        {
            return Cache[24419] ?? ReadString(24419, 1443611, 32);
        }

        public static string GetString24420()
        {
            return Cache[24420] ?? ReadString(24420, 1443643, 18);
        }

        public static string GetString24421()
        {
            return Cache[24421] ?? ReadString(24421, 1443661, 73);
        }

        public static string GetString24422()
        {
            return Cache[24422] ?? ReadString(24422, 1443734, 38);
        }

        public static string GetString24423()
        {
            return Cache[24423] ?? ReadString(24423, 1443772, 17);
        }

        public static string GetString24424()
        {
            return Cache[24424] ?? ReadString(24424, 1443789, 32);
        }

        public static string GetString24425()
        {
            return Cache[24425] ?? ReadString(24425, 1443821, 19);
        }

        public static string GetString24426()
        {
            return Cache[24426] ?? ReadString(24426, 1443840, 23);
        }

        public static string GetString24427()
        {
            return Cache[24427] ?? ReadString(24427, 1443863, 27);
        }

        /// <summary>
        /// Twin spans of 36: 1443890 to 1443926 here, and 1443926 to 1443962 in GetString24429.
        /// </summary>
        public static string GetString24428()
        {
            return Cache[24428] ?? ReadString(24428, 1443890, 36);
        }

        public static string GetString24429()
        {
            return Cache[24429] ?? ReadString(24429, 1443926, 36);
        }

        /// <summary>
        /// 1443962 + 97 = 1444059, the start of GetString24431, which drops back to a span of 27.
        /// </summary>
        public static string GetString24430()
        {
            return Cache[24430] ?? ReadString(24430, 1443962, 97);
        }

        public static string GetString24431()
        {
            return Cache[24431] ?? ReadString(24431, 1444059, 27);
        }

        public static string GetString24432()
        {
            return Cache[24432] ?? ReadString(24432, 1444086, 49);
        }

        public static string GetString24433()
        {
            return Cache[24433] ?? ReadString(24433, 1444135, 57);
        }

        /// <summary>
        /// 1444192 + 96 = 1444288, the start of GetString24435, whose span of 56 reaches 1444344.
        /// </summary>
        public static string GetString24434()
        {
            return Cache[24434] ?? ReadString(24434, 1444192, 96);
        }

        public static string GetString24435()
        {
            return Cache[24435] ?? ReadString(24435, 1444288, 56);
        }

        public static string GetString24436()
        {
            return Cache[24436] ?? ReadString(24436, 1444344, 19);
        }

        public static string GetString24437()
        {
            return Cache[24437] ?? ReadString(24437, 1444363, 56);
        }

        public static string GetString24438()
        {
            return Cache[24438] ?? ReadString(24438, 1444419, 17);
        }

        public static string GetString24439()
        {
            return Cache[24439] ?? ReadString(24439, 1444436, 54);
        }

        public static string GetString24440()
        {
            return Cache[24440] ?? ReadString(24440, 1444490, 19);
        }

        /// <summary>
        /// GetString24440 and this accessor pass 19 and 54, so 1444490 + 19 + 54 = 1444563, the
        /// start of GetString24442.
        /// </summary>
        public static string GetString24441()
        {
            return Cache[24441] ?? ReadString(24441, 1444509, 54);
        }

        public static string GetString24442()
        {
            return Cache[24442] ?? ReadString(24442, 1444563, 99);
        }

        public static string GetString24443()
        {
            return Cache[24443] ?? ReadString(24443, 1444662, 73);
        }

        /// <summary>
        /// At 121 this is the second widest range, 1444735 to 1444856, just under the 123 of
        /// GetString24318.
        /// </summary>
        public static string GetString24444()
        {
            return Cache[24444] ?? ReadString(24444, 1444735, 121);
        }

        public static string GetString24445()
        {
            return Cache[24445] ?? ReadString(24445, 1444856, 98);
        }

        /// <summary>
        /// 1444954 + 99 = 1445053, the start of the last accessor here.
        /// </summary>
        public static string GetString24446()
        {
            return Cache[24446] ?? ReadString(24446, 1444954, 99);
        }

        /// <summary>
        /// This closes the run: 1445053 + 67 = 1445120, so the 132 accessors cover 1445120 −
        /// 1436036 = 9084 positions in all.
        /// </summary>
        public static string GetString24447()
        {
            return Cache[24447] ?? ReadString(24447, 1445053, 67);
        }
    }
}
