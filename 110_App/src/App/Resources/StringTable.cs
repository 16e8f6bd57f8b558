/*
 * Provides 320 static accessors, one for each index from 18211 to 18530, each returning the entry
 * already held in the shared Cache at that index or, when that slot is null, whatever amdd returns
 * for the same index and two further integers. Cache is the only state the accessors share, and
 * they only read it, so whether a later call skips amdd depends on amdd or other code filling the
 * slot. No accessor calls another, so they can be used in any order. Across all of them the
 * integers form one unbroken run: each call's second argument equals the previous call's second
 * plus third argument, from 1122641 up to 1146506 + 95 = 1146601 at the end.
 */
namespace App.Resources
{
    internal partial class StringTable
    {
        /// <summary>
        /// Start of the run: every later second argument is reached from 1122641 by adding third
        /// arguments in order, beginning with 1122641 + 105 = 1122746 for the accessor below.
        /// </summary>
        public static string GetCachedString18211()
        {
            // The ?? operator calls amdd only when Cache[18211] is null; any non-null entry is
            // returned as it stands, and amdd is not called at all.
            return Cache[18211] ?? amdd(18211, 1122641, 105);
        }

        /// <summary>
        /// Nothing in this accessor writes to Cache, so while slot 18212 stays null, each call runs
        /// amdd again with the same three arguments.
        /// </summary>
        public static string GetCachedString18212()
        {
            // Worked link in the chain: 1122746 + 95 = 1122841, which is exactly the second
            // argument passed by the 18213 accessor below.
            return Cache[18212] ?? amdd(18212, 1122746, 95);
        }

        public static string GetCachedString18213()
        {
            // The first argument repeats the index used to read Cache, so the slot checked and the
            // value handed to amdd always match; renumbering an accessor means changing both
            // together.
            return Cache[18213] ?? amdd(18213, 1122841, 107);
        }

        public static string GetCachedString18214()
        {
            // Cache is read once, before amdd runs; if another thread fills slot 18214 while amdd
            // is working, this call still returns amdd's result and not the newly stored entry.
            return Cache[18214] ?? amdd(18214, 1122948, 109);
        }

        /// <summary>
        /// No lock is taken, so two threads that both find slot 18215 null each make their own amdd
        /// call with 1123057 and 96.
        /// </summary>
        public static string GetCachedString18215()
        {
            // If amdd itself returns null, that null goes straight back to the caller; the
            // accessor substitutes no default value.
            return Cache[18215] ?? amdd(18215, 1123057, 96);
        }

        public static string GetCachedString18216()
        {
            // 1123153 + 104 = 1123257, the start used by 18217; a change to this 104 would have to
            // shift every later second argument by the same amount to keep the run unbroken.
            return Cache[18216] ?? amdd(18216, 1123153, 104);
        }

        public static string GetCachedString18217()
        {
            // The third argument falls from 104 to 12 here with no gap: 1123257 + 12 = 1123269,
            // the second argument of the 18218 accessor.
            return Cache[18217] ?? amdd(18217, 1123257, 12);
        }

        public static string GetCachedString18218()
        {
            // 1123269 + 20 = 1123289 for 18219; the index goes up by one per accessor while the
            // second argument goes up by the third argument of the accessor before it.
            return Cache[18218] ?? amdd(18218, 1123269, 20);
        }

        public static string GetCachedString18219()
        {
            return Cache[18219] ?? amdd(18219, 1123289, 21);
        }

        public static string GetCachedString18220()
        {
            // The short values 20 and 21 alternate across 18218 to 18221; 1123310 + 20 = 1123330
            // feeds 18221.
            return Cache[18220] ?? amdd(18220, 1123310, 20);
        }

        public static string GetCachedString18221()
        {
            return Cache[18221] ?? amdd(18221, 1123330, 21);
        }

        public static string GetCachedString18222()
        {
            return Cache[18222] ?? amdd(18222, 1123351, 18);
        }

        public static string GetCachedString18223()
        {
            // 1123369 + 24 = 1123393, the second argument of 18224, where the third arguments jump
            // back to the eighties.
            return Cache[18223] ?? amdd(18223, 1123369, 24);
        }

        public static string GetCachedString18224()
        {
            // The 81, 82, 81, 82, 79 run from here moves the second argument from 1123393 to
            // 1123798 in five steps.
            return Cache[18224] ?? amdd(18224, 1123393, 81);
        }

        public static string GetCachedString18225()
        {
            return Cache[18225] ?? amdd(18225, 1123474, 82);
        }

        public static string GetCachedString18226()
        {
            return Cache[18226] ?? amdd(18226, 1123556, 81);
        }

        public static string GetCachedString18227()
        {
            return Cache[18227] ?? amdd(18227, 1123637, 82);
        }

        public static string GetCachedString18228()
        {
            // 1123719 + 79 = 1123798, the value 18229 starts from.
            return Cache[18228] ?? amdd(18228, 1123719, 79);
        }

        public static string GetCachedString18229()
        {
            // A third argument of 11 moves the next start only to 1123809; small and large third
            // arguments sit side by side in the same run.
            return Cache[18229] ?? amdd(18229, 1123798, 11);
        }

        public static string GetCachedString18230()
        {
            return Cache[18230] ?? amdd(18230, 1123809, 19);
        }

        public static string GetCachedString18231()
        {
            return Cache[18231] ?? amdd(18231, 1123828, 22);
        }

        public static string GetCachedString18232()
        {
            // 1123850 + 29 = 1123879 hands over to 18233, which opens a stretch of third arguments
            // above 100.
            return Cache[18232] ?? amdd(18232, 1123850, 29);
        }

        public static string GetCachedString18233()
        {
            return Cache[18233] ?? amdd(18233, 1123879, 111);
        }

        public static string GetCachedString18234()
        {
            return Cache[18234] ?? amdd(18234, 1123990, 104);
        }

        public static string GetCachedString18235()
        {
            return Cache[18235] ?? amdd(18235, 1124094, 112);
        }

        public static string GetCachedString18236()
        {
            return Cache[18236] ?? amdd(18236, 1124206, 113);
        }

        public static string GetCachedString18237()
        {
            return Cache[18237] ?? amdd(18237, 1124319, 104);
        }

        public static string GetCachedString18238()
        {
            return Cache[18238] ?? amdd(18238, 1124423, 102);
        }

        public static string GetCachedString18239()
        {
            // 1124525 + 118 = 1124643 for 18240.
            return Cache[18239] ?? amdd(18239, 1124525, 118);
        }

        public static string GetCachedString18240()
        {
            return Cache[18240] ?? amdd(18240, 1124643, 111);
        }

        public static string GetCachedString18241()
        {
            // 119 here and 120 in 18242 below are the two largest third arguments among all the
            // accessors.
            return Cache[18241] ?? amdd(18241, 1124754, 119);
        }

        public static string GetCachedString18242()
        {
            // The largest third argument, 120, carries 1124873 to 1124993, the start of 18243.
            return Cache[18242] ?? amdd(18242, 1124873, 120);
        }

        public static string GetCachedString18243()
        {
            return Cache[18243] ?? amdd(18243, 1124993, 111);
        }

        public static string GetCachedString18244()
        {
            return Cache[18244] ?? amdd(18244, 1125104, 109);
        }

        public static string GetCachedString18245()
        {
            return Cache[18245] ?? amdd(18245, 1125213, 108);
        }

        public static string GetCachedString18246()
        {
            return Cache[18246] ?? amdd(18246, 1125321, 110);
        }

        public static string GetCachedString18247()
        {
            // 1125431 + 117 = 1125548, where 18248 switches back to a short third argument of 17.
            return Cache[18247] ?? amdd(18247, 1125431, 117);
        }

        public static string GetCachedString18248()
        {
            // 1125548 + 17 = 1125565 for 18249; even a value this small keeps the next call's
            // start flush against this one.
            return Cache[18248] ?? amdd(18248, 1125548, 17);
        }

        public static string GetCachedString18249()
        {
            return Cache[18249] ?? amdd(18249, 1125565, 16);
        }

        public static string GetCachedString18250()
        {
            return Cache[18250] ?? amdd(18250, 1125581, 18);
        }

        public static string GetCachedString18251()
        {
            return Cache[18251] ?? amdd(18251, 1125599, 24);
        }

        public static string GetCachedString18252()
        {
            return Cache[18252] ?? amdd(18252, 1125623, 28);
        }

        public static string GetCachedString18253()
        {
            // 1125651 + 80 = 1125731 feeds 18254, the first of several calls with third arguments
            // in the sixties and seventies.
            return Cache[18253] ?? amdd(18253, 1125651, 80);
        }

        public static string GetCachedString18254()
        {
            return Cache[18254] ?? amdd(18254, 1125731, 70);
        }

        public static string GetCachedString18255()
        {
            return Cache[18255] ?? amdd(18255, 1125801, 75);
        }

        public static string GetCachedString18256()
        {
            return Cache[18256] ?? amdd(18256, 1125876, 74);
        }

        public static string GetCachedString18257()
        {
            return Cache[18257] ?? amdd(18257, 1125950, 69);
        }

        public static string GetCachedString18258()
        {
            // 1126019 + 23 = 1126042, the second argument of 18259 directly below.
            return Cache[18258] ?? amdd(18258, 1126019, 23);
        }

        public static string GetCachedString18259()
        {
            // Equal third arguments do not make calls interchangeable: 18259 and 18260 both pass
            // 64, but their second arguments differ by exactly that 64.
            return Cache[18259] ?? amdd(18259, 1126042, 64);
        }

        public static string GetCachedString18260()
        {
            // 1126106 + 64 = 1126170, the start of 18261.
            return Cache[18260] ?? amdd(18260, 1126106, 64);
        }

        public static string GetCachedString18261()
        {
            return Cache[18261] ?? amdd(18261, 1126170, 72);
        }

        public static string GetCachedString18262()
        {
            return Cache[18262] ?? amdd(18262, 1126242, 72);
        }

        public static string GetCachedString18263()
        {
            return Cache[18263] ?? amdd(18263, 1126314, 69);
        }

        public static string GetCachedString18264()
        {
            return Cache[18264] ?? amdd(18264, 1126383, 71);
        }

        public static string GetCachedString18265()
        {
            // 1126454 + 75 = 1126529 for 18266.
            return Cache[18265] ?? amdd(18265, 1126454, 75);
        }

        public static string GetCachedString18266()
        {
            // 12 moves the next start to 1126541; the 18266 to 18268 trio passes 12, 15 and 12.
            return Cache[18266] ?? amdd(18266, 1126529, 12);
        }

        public static string GetCachedString18267()
        {
            return Cache[18267] ?? amdd(18267, 1126541, 15);
        }

        public static string GetCachedString18268()
        {
            return Cache[18268] ?? amdd(18268, 1126556, 12);
        }

        public static string GetCachedString18269()
        {
            return Cache[18269] ?? amdd(18269, 1126568, 21);
        }

        public static string GetCachedString18270()
        {
            return Cache[18270] ?? amdd(18270, 1126589, 28);
        }

        public static string GetCachedString18271()
        {
            // 1126617 + 103 = 1126720, the second argument of 18272.
            return Cache[18271] ?? amdd(18271, 1126617, 103);
        }

        public static string GetCachedString18272()
        {
            return Cache[18272] ?? amdd(18272, 1126720, 105);
        }

        public static string GetCachedString18273()
        {
            return Cache[18273] ?? amdd(18273, 1126825, 108);
        }

        public static string GetCachedString18274()
        {
            return Cache[18274] ?? amdd(18274, 1126933, 105);
        }

        public static string GetCachedString18275()
        {
            return Cache[18275] ?? amdd(18275, 1127038, 112);
        }

        public static string GetCachedString18276()
        {
            return Cache[18276] ?? amdd(18276, 1127150, 113);
        }

        public static string GetCachedString18277()
        {
            return Cache[18277] ?? amdd(18277, 1127263, 110);
        }

        public static string GetCachedString18278()
        {
            // 1127373 + 116 = 1127489, where 18279 passes only 9.
            return Cache[18278] ?? amdd(18278, 1127373, 116);
        }

        public static string GetCachedString18279()
        {
            // 1127489 + 9 = 1127498, the start of 18280.
            return Cache[18279] ?? amdd(18279, 1127489, 9);
        }

        public static string GetCachedString18280()
        {
            return Cache[18280] ?? amdd(18280, 1127498, 24);
        }

        public static string GetCachedString18281()
        {
            return Cache[18281] ?? amdd(18281, 1127522, 71);
        }

        public static string GetCachedString18282()
        {
            return Cache[18282] ?? amdd(18282, 1127593, 72);
        }

        public static string GetCachedString18283()
        {
            // 1127665 + 68 = 1127733 for 18284.
            return Cache[18283] ?? amdd(18283, 1127665, 68);
        }

        public static string GetCachedString18284()
        {
            return Cache[18284] ?? amdd(18284, 1127733, 15);
        }

        public static string GetCachedString18285()
        {
            return Cache[18285] ?? amdd(18285, 1127748, 14);
        }

        public static string GetCachedString18286()
        {
            return Cache[18286] ?? amdd(18286, 1127762, 11);
        }

        public static string GetCachedString18287()
        {
            // The 18287 and 18288 accessors both pass 24: 1127773 + 24 = 1127797, then 1127797 +
            // 24 = 1127821.
            return Cache[18287] ?? amdd(18287, 1127773, 24);
        }

        public static string GetCachedString18288()
        {
            return Cache[18288] ?? amdd(18288, 1127797, 24);
        }

        public static string GetCachedString18289()
        {
            return Cache[18289] ?? amdd(18289, 1127821, 30);
        }

        public static string GetCachedString18290()
        {
            // 1127851 + 103 = 1127954, the start of 18291.
            return Cache[18290] ?? amdd(18290, 1127851, 103);
        }

        public static string GetCachedString18291()
        {
            return Cache[18291] ?? amdd(18291, 1127954, 107);
        }

        public static string GetCachedString18292()
        {
            return Cache[18292] ?? amdd(18292, 1128061, 107);
        }

        public static string GetCachedString18293()
        {
            return Cache[18293] ?? amdd(18293, 1128168, 112);
        }

        public static string GetCachedString18294()
        {
            return Cache[18294] ?? amdd(18294, 1128280, 104);
        }

        public static string GetCachedString18295()
        {
            return Cache[18295] ?? amdd(18295, 1128384, 105);
        }

        public static string GetCachedString18296()
        {
            return Cache[18296] ?? amdd(18296, 1128489, 103);
        }

        public static string GetCachedString18297()
        {
            return Cache[18297] ?? amdd(18297, 1128592, 104);
        }

        public static string GetCachedString18298()
        {
            // 1128696 + 11 = 1128707 for 18299.
            return Cache[18298] ?? amdd(18298, 1128696, 11);
        }

        public static string GetCachedString18299()
        {
            return Cache[18299] ?? amdd(18299, 1128707, 23);
        }

        public static string GetCachedString18300()
        {
            return Cache[18300] ?? amdd(18300, 1128730, 102);
        }

        public static string GetCachedString18301()
        {
            return Cache[18301] ?? amdd(18301, 1128832, 104);
        }

        public static string GetCachedString18302()
        {
            return Cache[18302] ?? amdd(18302, 1128936, 108);
        }

        public static string GetCachedString18303()
        {
            return Cache[18303] ?? amdd(18303, 1129044, 104);
        }

        public static string GetCachedString18304()
        {
            // 1129148 + 114 = 1129262, where a run of third arguments from 9 to 16 begins.
            return Cache[18304] ?? amdd(18304, 1129148, 114);
        }

        public static string GetCachedString18305()
        {
            return Cache[18305] ?? amdd(18305, 1129262, 11);
        }

        public static string GetCachedString18306()
        {
            return Cache[18306] ?? amdd(18306, 1129273, 12);
        }

        public static string GetCachedString18307()
        {
            // 1129285 + 9 = 1129294 for 18308.
            return Cache[18307] ?? amdd(18307, 1129285, 9);
        }

        public static string GetCachedString18308()
        {
            return Cache[18308] ?? amdd(18308, 1129294, 16);
        }

        public static string GetCachedString18309()
        {
            return Cache[18309] ?? amdd(18309, 1129310, 15);
        }

        public static string GetCachedString18310()
        {
            return Cache[18310] ?? amdd(18310, 1129325, 10);
        }

        public static string GetCachedString18311()
        {
            return Cache[18311] ?? amdd(18311, 1129335, 11);
        }

        public static string GetCachedString18312()
        {
            return Cache[18312] ?? amdd(18312, 1129346, 15);
        }

        public static string GetCachedString18313()
        {
            // 1129361 + 99 = 1129460 opens the stretch from 18313 to 18333, where all third
            // arguments lie between 94 and 111.
            return Cache[18313] ?? amdd(18313, 1129361, 99);
        }

        public static string GetCachedString18314()
        {
            return Cache[18314] ?? amdd(18314, 1129460, 105);
        }

        public static string GetCachedString18315()
        {
            return Cache[18315] ?? amdd(18315, 1129565, 95);
        }

        public static string GetCachedString18316()
        {
            return Cache[18316] ?? amdd(18316, 1129660, 97);
        }

        public static string GetCachedString18317()
        {
            return Cache[18317] ?? amdd(18317, 1129757, 105);
        }

        public static string GetCachedString18318()
        {
            return Cache[18318] ?? amdd(18318, 1129862, 94);
        }

        public static string GetCachedString18319()
        {
            return Cache[18319] ?? amdd(18319, 1129956, 100);
        }

        public static string GetCachedString18320()
        {
            return Cache[18320] ?? amdd(18320, 1130056, 102);
        }

        public static string GetCachedString18321()
        {
            return Cache[18321] ?? amdd(18321, 1130158, 94);
        }

        public static string GetCachedString18322()
        {
            return Cache[18322] ?? amdd(18322, 1130252, 100);
        }

        public static string GetCachedString18323()
        {
            return Cache[18323] ?? amdd(18323, 1130352, 97);
        }

        public static string GetCachedString18324()
        {
            // 1130449 + 109 = 1130558 for 18325.
            return Cache[18324] ?? amdd(18324, 1130449, 109);
        }

        public static string GetCachedString18325()
        {
            return Cache[18325] ?? amdd(18325, 1130558, 96);
        }

        public static string GetCachedString18326()
        {
            return Cache[18326] ?? amdd(18326, 1130654, 101);
        }

        public static string GetCachedString18327()
        {
            return Cache[18327] ?? amdd(18327, 1130755, 97);
        }

        public static string GetCachedString18328()
        {
            return Cache[18328] ?? amdd(18328, 1130852, 107);
        }

        public static string GetCachedString18329()
        {
            return Cache[18329] ?? amdd(18329, 1130959, 107);
        }

        public static string GetCachedString18330()
        {
            return Cache[18330] ?? amdd(18330, 1131066, 111);
        }

        public static string GetCachedString18331()
        {
            return Cache[18331] ?? amdd(18331, 1131177, 109);
        }

        public static string GetCachedString18332()
        {
            return Cache[18332] ?? amdd(18332, 1131286, 98);
        }

        public static string GetCachedString18333()
        {
            return Cache[18333] ?? amdd(18333, 1131384, 100);
        }

        public static string GetCachedString18334()
        {
            // 1131484 + 21 = 1131505, the start of 18335.
            return Cache[18334] ?? amdd(18334, 1131484, 21);
        }

        public static string GetCachedString18335()
        {
            // 67, 66 and 70 across 18335 to 18337 carry the start from 1131505 to 1131708.
            return Cache[18335] ?? amdd(18335, 1131505, 67);
        }

        public static string GetCachedString18336()
        {
            return Cache[18336] ?? amdd(18336, 1131572, 66);
        }

        public static string GetCachedString18337()
        {
            return Cache[18337] ?? amdd(18337, 1131638, 70);
        }

        public static string GetCachedString18338()
        {
            return Cache[18338] ?? amdd(18338, 1131708, 24);
        }

        public static string GetCachedString18339()
        {
            return Cache[18339] ?? amdd(18339, 1131732, 108);
        }

        public static string GetCachedString18340()
        {
            return Cache[18340] ?? amdd(18340, 1131840, 105);
        }

        public static string GetCachedString18341()
        {
            // A third argument of 5 moves the next start only from 1131945 to 1131950.
            return Cache[18341] ?? amdd(18341, 1131945, 5);
        }

        public static string GetCachedString18342()
        {
            return Cache[18342] ?? amdd(18342, 1131950, 14);
        }

        public static string GetCachedString18343()
        {
            return Cache[18343] ?? amdd(18343, 1131964, 10);
        }

        public static string GetCachedString18344()
        {
            return Cache[18344] ?? amdd(18344, 1131974, 6);
        }

        public static string GetCachedString18345()
        {
            return Cache[18345] ?? amdd(18345, 1131980, 11);
        }

        public static string GetCachedString18346()
        {
            return Cache[18346] ?? amdd(18346, 1131991, 10);
        }

        public static string GetCachedString18347()
        {
            return Cache[18347] ?? amdd(18347, 1132001, 22);
        }

        public static string GetCachedString18348()
        {
            // 18348 and 18349 both pass 10, so their starts step 1132023, 1132033, 1132043.
            return Cache[18348] ?? amdd(18348, 1132023, 10);
        }

        public static string GetCachedString18349()
        {
            return Cache[18349] ?? amdd(18349, 1132033, 10);
        }

        public static string GetCachedString18350()
        {
            // 18350 and 18351 both pass 9: 1132043 + 9 = 1132052, then 1132052 + 9 = 1132061.
            return Cache[18350] ?? amdd(18350, 1132043, 9);
        }

        public static string GetCachedString18351()
        {
            return Cache[18351] ?? amdd(18351, 1132052, 9);
        }

        public static string GetCachedString18352()
        {
            return Cache[18352] ?? amdd(18352, 1132061, 11);
        }

        public static string GetCachedString18353()
        {
            return Cache[18353] ?? amdd(18353, 1132072, 21);
        }

        public static string GetCachedString18354()
        {
            return Cache[18354] ?? amdd(18354, 1132093, 20);
        }

        public static string GetCachedString18355()
        {
            return Cache[18355] ?? amdd(18355, 1132113, 6);
        }

        public static string GetCachedString18356()
        {
            return Cache[18356] ?? amdd(18356, 1132119, 21);
        }

        public static string GetCachedString18357()
        {
            // 1132140 + 5 = 1132145 for 18358.
            return Cache[18357] ?? amdd(18357, 1132140, 5);
        }

        public static string GetCachedString18358()
        {
            return Cache[18358] ?? amdd(18358, 1132145, 8);
        }

        public static string GetCachedString18359()
        {
            return Cache[18359] ?? amdd(18359, 1132153, 7);
        }

        public static string GetCachedString18360()
        {
            return Cache[18360] ?? amdd(18360, 1132160, 7);
        }

        public static string GetCachedString18361()
        {
            return Cache[18361] ?? amdd(18361, 1132167, 25);
        }

        public static string GetCachedString18362()
        {
            return Cache[18362] ?? amdd(18362, 1132192, 6);
        }

        public static string GetCachedString18363()
        {
            return Cache[18363] ?? amdd(18363, 1132198, 7);
        }

        public static string GetCachedString18364()
        {
            // 2 is the smallest third argument in the run, shared only with 18508; 1132205 + 2 =
            // 1132207 for 18365.
            return Cache[18364] ?? amdd(18364, 1132205, 2);
        }

        public static string GetCachedString18365()
        {
            // 1132207 + 12 = 1132219 for 18366.
            return Cache[18365] ?? amdd(18365, 1132207, 12);
        }

        public static string GetCachedString18366()
        {
            return Cache[18366] ?? amdd(18366, 1132219, 22);
        }

        public static string GetCachedString18367()
        {
            return Cache[18367] ?? amdd(18367, 1132241, 25);
        }

        public static string GetCachedString18368()
        {
            return Cache[18368] ?? amdd(18368, 1132266, 26);
        }

        public static string GetCachedString18369()
        {
            return Cache[18369] ?? amdd(18369, 1132292, 13);
        }

        public static string GetCachedString18370()
        {
            return Cache[18370] ?? amdd(18370, 1132305, 11);
        }

        public static string GetCachedString18371()
        {
            return Cache[18371] ?? amdd(18371, 1132316, 13);
        }

        public static string GetCachedString18372()
        {
            return Cache[18372] ?? amdd(18372, 1132329, 14);
        }

        public static string GetCachedString18373()
        {
            return Cache[18373] ?? amdd(18373, 1132343, 14);
        }

        public static string GetCachedString18374()
        {
            return Cache[18374] ?? amdd(18374, 1132357, 16);
        }

        public static string GetCachedString18375()
        {
            return Cache[18375] ?? amdd(18375, 1132373, 16);
        }

        public static string GetCachedString18376()
        {
            // 1132389 + 26 = 1132415, where 18377 opens a stretch of third arguments between 90
            // and 108.
            return Cache[18376] ?? amdd(18376, 1132389, 26);
        }

        public static string GetCachedString18377()
        {
            return Cache[18377] ?? amdd(18377, 1132415, 97);
        }

        public static string GetCachedString18378()
        {
            return Cache[18378] ?? amdd(18378, 1132512, 90);
        }

        public static string GetCachedString18379()
        {
            return Cache[18379] ?? amdd(18379, 1132602, 94);
        }

        public static string GetCachedString18380()
        {
            return Cache[18380] ?? amdd(18380, 1132696, 104);
        }

        public static string GetCachedString18381()
        {
            return Cache[18381] ?? amdd(18381, 1132800, 104);
        }

        public static string GetCachedString18382()
        {
            return Cache[18382] ?? amdd(18382, 1132904, 104);
        }

        public static string GetCachedString18383()
        {
            return Cache[18383] ?? amdd(18383, 1133008, 106);
        }

        public static string GetCachedString18384()
        {
            // 18384 and 18385 both pass 103: 1133114 + 103 = 1133217, and 1133217 + 103 = 1133320.
            return Cache[18384] ?? amdd(18384, 1133114, 103);
        }

        public static string GetCachedString18385()
        {
            return Cache[18385] ?? amdd(18385, 1133217, 103);
        }

        public static string GetCachedString18386()
        {
            return Cache[18386] ?? amdd(18386, 1133320, 105);
        }

        public static string GetCachedString18387()
        {
            return Cache[18387] ?? amdd(18387, 1133425, 101);
        }

        public static string GetCachedString18388()
        {
            return Cache[18388] ?? amdd(18388, 1133526, 103);
        }

        public static string GetCachedString18389()
        {
            return Cache[18389] ?? amdd(18389, 1133629, 102);
        }

        public static string GetCachedString18390()
        {
            return Cache[18390] ?? amdd(18390, 1133731, 102);
        }

        public static string GetCachedString18391()
        {
            return Cache[18391] ?? amdd(18391, 1133833, 104);
        }

        public static string GetCachedString18392()
        {
            return Cache[18392] ?? amdd(18392, 1133937, 99);
        }

        public static string GetCachedString18393()
        {
            return Cache[18393] ?? amdd(18393, 1134036, 101);
        }

        public static string GetCachedString18394()
        {
            return Cache[18394] ?? amdd(18394, 1134137, 97);
        }

        public static string GetCachedString18395()
        {
            return Cache[18395] ?? amdd(18395, 1134234, 103);
        }

        public static string GetCachedString18396()
        {
            return Cache[18396] ?? amdd(18396, 1134337, 100);
        }

        public static string GetCachedString18397()
        {
            return Cache[18397] ?? amdd(18397, 1134437, 108);
        }

        public static string GetCachedString18398()
        {
            return Cache[18398] ?? amdd(18398, 1134545, 99);
        }

        public static string GetCachedString18399()
        {
            return Cache[18399] ?? amdd(18399, 1134644, 102);
        }

        public static string GetCachedString18400()
        {
            // 18400 and 18401 both pass 100, moving the start 1134746 to 1134846 to 1134946.
            return Cache[18400] ?? amdd(18400, 1134746, 100);
        }

        public static string GetCachedString18401()
        {
            return Cache[18401] ?? amdd(18401, 1134846, 100);
        }

        public static string GetCachedString18402()
        {
            return Cache[18402] ?? amdd(18402, 1134946, 98);
        }

        public static string GetCachedString18403()
        {
            return Cache[18403] ?? amdd(18403, 1135044, 105);
        }

        public static string GetCachedString18404()
        {
            return Cache[18404] ?? amdd(18404, 1135149, 99);
        }

        public static string GetCachedString18405()
        {
            return Cache[18405] ?? amdd(18405, 1135248, 107);
        }

        public static string GetCachedString18406()
        {
            return Cache[18406] ?? amdd(18406, 1135355, 98);
        }

        public static string GetCachedString18407()
        {
            return Cache[18407] ?? amdd(18407, 1135453, 105);
        }

        public static string GetCachedString18408()
        {
            return Cache[18408] ?? amdd(18408, 1135558, 103);
        }

        public static string GetCachedString18409()
        {
            return Cache[18409] ?? amdd(18409, 1135661, 104);
        }

        public static string GetCachedString18410()
        {
            // 1135765 + 105 = 1135870 for 18411.
            return Cache[18410] ?? amdd(18410, 1135765, 105);
        }

        public static string GetCachedString18411()
        {
            return Cache[18411] ?? amdd(18411, 1135870, 97);
        }

        public static string GetCachedString18412()
        {
            return Cache[18412] ?? amdd(18412, 1135967, 99);
        }

        public static string GetCachedString18413()
        {
            return Cache[18413] ?? amdd(18413, 1136066, 99);
        }

        public static string GetCachedString18414()
        {
            return Cache[18414] ?? amdd(18414, 1136165, 101);
        }

        public static string GetCachedString18415()
        {
            return Cache[18415] ?? amdd(18415, 1136266, 102);
        }

        public static string GetCachedString18416()
        {
            return Cache[18416] ?? amdd(18416, 1136368, 101);
        }

        public static string GetCachedString18417()
        {
            return Cache[18417] ?? amdd(18417, 1136469, 104);
        }

        public static string GetCachedString18418()
        {
            return Cache[18418] ?? amdd(18418, 1136573, 104);
        }

        public static string GetCachedString18419()
        {
            return Cache[18419] ?? amdd(18419, 1136677, 102);
        }

        public static string GetCachedString18420()
        {
            return Cache[18420] ?? amdd(18420, 1136779, 108);
        }

        public static string GetCachedString18421()
        {
            return Cache[18421] ?? amdd(18421, 1136887, 104);
        }

        public static string GetCachedString18422()
        {
            // 18422 and 18423 both pass 110: 1136991, 1137101, 1137211 are the starts in turn.
            return Cache[18422] ?? amdd(18422, 1136991, 110);
        }

        public static string GetCachedString18423()
        {
            return Cache[18423] ?? amdd(18423, 1137101, 110);
        }

        public static string GetCachedString18424()
        {
            return Cache[18424] ?? amdd(18424, 1137211, 107);
        }

        public static string GetCachedString18425()
        {
            return Cache[18425] ?? amdd(18425, 1137318, 100);
        }

        public static string GetCachedString18426()
        {
            return Cache[18426] ?? amdd(18426, 1137418, 100);
        }

        public static string GetCachedString18427()
        {
            return Cache[18427] ?? amdd(18427, 1137518, 111);
        }

        public static string GetCachedString18428()
        {
            return Cache[18428] ?? amdd(18428, 1137629, 101);
        }

        public static string GetCachedString18429()
        {
            return Cache[18429] ?? amdd(18429, 1137730, 106);
        }

        public static string GetCachedString18430()
        {
            return Cache[18430] ?? amdd(18430, 1137836, 100);
        }

        public static string GetCachedString18431()
        {
            return Cache[18431] ?? amdd(18431, 1137936, 106);
        }

        public static string GetCachedString18432()
        {
            return Cache[18432] ?? amdd(18432, 1138042, 106);
        }

        public static string GetCachedString18433()
        {
            return Cache[18433] ?? amdd(18433, 1138148, 108);
        }

        public static string GetCachedString18434()
        {
            return Cache[18434] ?? amdd(18434, 1138256, 108);
        }

        public static string GetCachedString18435()
        {
            return Cache[18435] ?? amdd(18435, 1138364, 111);
        }

        public static string GetCachedString18436()
        {
            return Cache[18436] ?? amdd(18436, 1138475, 107);
        }

        public static string GetCachedString18437()
        {
            return Cache[18437] ?? amdd(18437, 1138582, 113);
        }

        public static string GetCachedString18438()
        {
            // 1138695 + 113 = 1138808 for 18439.
            return Cache[18438] ?? amdd(18438, 1138695, 113);
        }

        public static string GetCachedString18439()
        {
            return Cache[18439] ?? amdd(18439, 1138808, 109);
        }

        public static string GetCachedString18440()
        {
            return Cache[18440] ?? amdd(18440, 1138917, 109);
        }

        public static string GetCachedString18441()
        {
            return Cache[18441] ?? amdd(18441, 1139026, 109);
        }

        public static string GetCachedString18442()
        {
            // 1139135 + 111 = 1139246 for 18443.
            return Cache[18442] ?? amdd(18442, 1139135, 111);
        }

        public static string GetCachedString18443()
        {
            return Cache[18443] ?? amdd(18443, 1139246, 112);
        }

        public static string GetCachedString18444()
        {
            return Cache[18444] ?? amdd(18444, 1139358, 108);
        }

        public static string GetCachedString18445()
        {
            return Cache[18445] ?? amdd(18445, 1139466, 114);
        }

        public static string GetCachedString18446()
        {
            return Cache[18446] ?? amdd(18446, 1139580, 114);
        }

        public static string GetCachedString18447()
        {
            return Cache[18447] ?? amdd(18447, 1139694, 110);
        }

        public static string GetCachedString18448()
        {
            return Cache[18448] ?? amdd(18448, 1139804, 110);
        }

        public static string GetCachedString18449()
        {
            return Cache[18449] ?? amdd(18449, 1139914, 110);
        }

        public static string GetCachedString18450()
        {
            return Cache[18450] ?? amdd(18450, 1140024, 112);
        }

        public static string GetCachedString18451()
        {
            return Cache[18451] ?? amdd(18451, 1140136, 112);
        }

        public static string GetCachedString18452()
        {
            return Cache[18452] ?? amdd(18452, 1140248, 108);
        }

        public static string GetCachedString18453()
        {
            return Cache[18453] ?? amdd(18453, 1140356, 114);
        }

        public static string GetCachedString18454()
        {
            return Cache[18454] ?? amdd(18454, 1140470, 114);
        }

        public static string GetCachedString18455()
        {
            return Cache[18455] ?? amdd(18455, 1140584, 111);
        }

        public static string GetCachedString18456()
        {
            return Cache[18456] ?? amdd(18456, 1140695, 104);
        }

        public static string GetCachedString18457()
        {
            return Cache[18457] ?? amdd(18457, 1140799, 104);
        }

        public static string GetCachedString18458()
        {
            // 1140903 + 115 = 1141018 for 18459.
            return Cache[18458] ?? amdd(18458, 1140903, 115);
        }

        public static string GetCachedString18459()
        {
            return Cache[18459] ?? amdd(18459, 1141018, 105);
        }

        public static string GetCachedString18460()
        {
            return Cache[18460] ?? amdd(18460, 1141123, 110);
        }

        public static string GetCachedString18461()
        {
            return Cache[18461] ?? amdd(18461, 1141233, 104);
        }

        public static string GetCachedString18462()
        {
            return Cache[18462] ?? amdd(18462, 1141337, 110);
        }

        public static string GetCachedString18463()
        {
            return Cache[18463] ?? amdd(18463, 1141447, 111);
        }

        public static string GetCachedString18464()
        {
            return Cache[18464] ?? amdd(18464, 1141558, 109);
        }

        public static string GetCachedString18465()
        {
            return Cache[18465] ?? amdd(18465, 1141667, 111);
        }

        public static string GetCachedString18466()
        {
            return Cache[18466] ?? amdd(18466, 1141778, 112);
        }

        public static string GetCachedString18467()
        {
            return Cache[18467] ?? amdd(18467, 1141890, 112);
        }

        public static string GetCachedString18468()
        {
            return Cache[18468] ?? amdd(18468, 1142002, 110);
        }

        public static string GetCachedString18469()
        {
            // 1142112 + 112 = 1142224, where 18470 drops to a third argument of 10.
            return Cache[18469] ?? amdd(18469, 1142112, 112);
        }

        public static string GetCachedString18470()
        {
            // 1142224 + 10 = 1142234 for 18471.
            return Cache[18470] ?? amdd(18470, 1142224, 10);
        }

        public static string GetCachedString18471()
        {
            return Cache[18471] ?? amdd(18471, 1142234, 15);
        }

        public static string GetCachedString18472()
        {
            return Cache[18472] ?? amdd(18472, 1142249, 13);
        }

        public static string GetCachedString18473()
        {
            // 56, 60 and 59 across 18473 to 18475 carry the start from 1142262 to 1142437.
            return Cache[18473] ?? amdd(18473, 1142262, 56);
        }

        public static string GetCachedString18474()
        {
            return Cache[18474] ?? amdd(18474, 1142318, 60);
        }

        public static string GetCachedString18475()
        {
            return Cache[18475] ?? amdd(18475, 1142378, 59);
        }

        public static string GetCachedString18476()
        {
            // 1142437 + 6 = 1142443, then 18477 adds 5 to reach 1142448.
            return Cache[18476] ?? amdd(18476, 1142437, 6);
        }

        public static string GetCachedString18477()
        {
            return Cache[18477] ?? amdd(18477, 1142443, 5);
        }

        public static string GetCachedString18478()
        {
            return Cache[18478] ?? amdd(18478, 1142448, 10);
        }

        public static string GetCachedString18479()
        {
            return Cache[18479] ?? amdd(18479, 1142458, 15);
        }

        public static string GetCachedString18480()
        {
            // 1142473 + 96 = 1142569 for 18481.
            return Cache[18480] ?? amdd(18480, 1142473, 96);
        }

        public static string GetCachedString18481()
        {
            return Cache[18481] ?? amdd(18481, 1142569, 99);
        }

        public static string GetCachedString18482()
        {
            return Cache[18482] ?? amdd(18482, 1142668, 95);
        }

        public static string GetCachedString18483()
        {
            return Cache[18483] ?? amdd(18483, 1142763, 93);
        }

        public static string GetCachedString18484()
        {
            return Cache[18484] ?? amdd(18484, 1142856, 99);
        }

        public static string GetCachedString18485()
        {
            return Cache[18485] ?? amdd(18485, 1142955, 95);
        }

        public static string GetCachedString18486()
        {
            return Cache[18486] ?? amdd(18486, 1143050, 97);
        }

        public static string GetCachedString18487()
        {
            return Cache[18487] ?? amdd(18487, 1143147, 99);
        }

        public static string GetCachedString18488()
        {
            return Cache[18488] ?? amdd(18488, 1143246, 97);
        }

        public static string GetCachedString18489()
        {
            return Cache[18489] ?? amdd(18489, 1143343, 93);
        }

        public static string GetCachedString18490()
        {
            return Cache[18490] ?? amdd(18490, 1143436, 95);
        }

        public static string GetCachedString18491()
        {
            return Cache[18491] ?? amdd(18491, 1143531, 96);
        }

        public static string GetCachedString18492()
        {
            // 1143627 + 15 = 1143642 for 18493.
            return Cache[18492] ?? amdd(18492, 1143627, 15);
        }

        public static string GetCachedString18493()
        {
            return Cache[18493] ?? amdd(18493, 1143642, 18);
        }

        public static string GetCachedString18494()
        {
            // 1143660 + 100 = 1143760 for 18495.
            return Cache[18494] ?? amdd(18494, 1143660, 100);
        }

        public static string GetCachedString18495()
        {
            return Cache[18495] ?? amdd(18495, 1143760, 99);
        }

        public static string GetCachedString18496()
        {
            return Cache[18496] ?? amdd(18496, 1143859, 103);
        }

        public static string GetCachedString18497()
        {
            return Cache[18497] ?? amdd(18497, 1143962, 94);
        }

        public static string GetCachedString18498()
        {
            return Cache[18498] ?? amdd(18498, 1144056, 110);
        }

        public static string GetCachedString18499()
        {
            return Cache[18499] ?? amdd(18499, 1144166, 98);
        }

        public static string GetCachedString18500()
        {
            // 1144264 + 96 = 1144360, the start of 18501.
            return Cache[18500] ?? amdd(18500, 1144264, 96);
        }

        public static string GetCachedString18501()
        {
            // 1144360 + 9 = 1144369 opens the short third arguments from 18501 to 18509.
            return Cache[18501] ?? amdd(18501, 1144360, 9);
        }

        public static string GetCachedString18502()
        {
            return Cache[18502] ?? amdd(18502, 1144369, 20);
        }

        public static string GetCachedString18503()
        {
            return Cache[18503] ?? amdd(18503, 1144389, 28);
        }

        public static string GetCachedString18504()
        {
            return Cache[18504] ?? amdd(18504, 1144417, 17);
        }

        public static string GetCachedString18505()
        {
            return Cache[18505] ?? amdd(18505, 1144434, 19);
        }

        public static string GetCachedString18506()
        {
            return Cache[18506] ?? amdd(18506, 1144453, 19);
        }

        public static string GetCachedString18507()
        {
            return Cache[18507] ?? amdd(18507, 1144472, 13);
        }

        public static string GetCachedString18508()
        {
            // The second use of the smallest third argument, 2: 1144485 + 2 = 1144487 for 18509.
            return Cache[18508] ?? amdd(18508, 1144485, 2);
        }

        public static string GetCachedString18509()
        {
            // 1144487 + 16 = 1144503 for 18510.
            return Cache[18509] ?? amdd(18509, 1144487, 16);
        }

        public static string GetCachedString18510()
        {
            // 1144503 + 98 = 1144601, the start of the last long stretch, with third arguments
            // from 94 to 109.
            return Cache[18510] ?? amdd(18510, 1144503, 98);
        }

        public static string GetCachedString18511()
        {
            return Cache[18511] ?? amdd(18511, 1144601, 97);
        }

        public static string GetCachedString18512()
        {
            return Cache[18512] ?? amdd(18512, 1144698, 100);
        }

        public static string GetCachedString18513()
        {
            return Cache[18513] ?? amdd(18513, 1144798, 108);
        }

        public static string GetCachedString18514()
        {
            return Cache[18514] ?? amdd(18514, 1144906, 97);
        }

        public static string GetCachedString18515()
        {
            return Cache[18515] ?? amdd(18515, 1145003, 96);
        }

        public static string GetCachedString18516()
        {
            return Cache[18516] ?? amdd(18516, 1145099, 97);
        }

        public static string GetCachedString18517()
        {
            return Cache[18517] ?? amdd(18517, 1145196, 94);
        }

        public static string GetCachedString18518()
        {
            return Cache[18518] ?? amdd(18518, 1145290, 100);
        }

        public static string GetCachedString18519()
        {
            return Cache[18519] ?? amdd(18519, 1145390, 96);
        }

        public static string GetCachedString18520()
        {
            // 1145486 + 98 = 1145584 for 18521.
            return Cache[18520] ?? amdd(18520, 1145486, 98);
        }

        public static string GetCachedString18521()
        {
            return Cache[18521] ?? amdd(18521, 1145584, 101);
        }

        public static string GetCachedString18522()
        {
            return Cache[18522] ?? amdd(18522, 1145685, 98);
        }

        public static string GetCachedString18523()
        {
            return Cache[18523] ?? amdd(18523, 1145783, 101);
        }

        public static string GetCachedString18524()
        {
            return Cache[18524] ?? amdd(18524, 1145884, 104);
        }

        public static string GetCachedString18525()
        {
            return Cache[18525] ?? amdd(18525, 1145988, 102);
        }

        public static string GetCachedString18526()
        {
            return Cache[18526] ?? amdd(18526, 1146090, 108);
        }

        public static string GetCachedString18527()
        {
            return Cache[18527] ?? amdd(18527, 1146198, 94);
        }

        public static string GetCachedString18528()
        {
            return Cache[18528] ?? amdd(18528, 1146292, 105);
        }

        public static string GetCachedString18529()
        {
            // 1146397 + 109 = 1146506, the second argument of 18530 below.
            return Cache[18529] ?? amdd(18529, 1146397, 109);
        }

        /// <summary>
        /// Last accessor: its 95 brings the run to 1146506 + 95 = 1146601, and no call here passes
        /// a second argument at or past that value.
        /// </summary>
        public static string GetCachedString18530()
        {
            // As in every accessor above, the index 18530 read from Cache is the same value passed
            // first to amdd.
            return Cache[18530] ?? amdd(18530, 1146506, 95);
        }
    }
}
