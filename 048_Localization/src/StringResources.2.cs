/*
 * Supplies 273 static, parameterless accessors, GetCachedString386 through GetCachedString658,
 * each tied to the slot of the shared static array cachedStrings that carries the same number as
 * its name. Every accessor returns its slot when the slot is non-null, and otherwise returns
 * whatever DecodeString gives for three integers: the slot index, a second number and a third. The
 * second numbers form one chain in slot order, where each equals the previous accessor's second
 * plus third argument. For example, 386's pair (17282, 2) leads to 17284, and 658's pair (19096,
 * 23) ends the chain at 19119. None of these accessors assigns to cachedStrings, takes a lock or
 * calls another accessor, so nothing here requires one to run before another.
 */
namespace Localization
{
	internal partial class StringResources
	{
		/// <summary>
		/// Reads slot 386 and passes 386 again as DecodeString's first argument. In every accessor
		/// here the number in the name, the slot read and that first argument are the same, so
		/// copying a method to add a slot means changing all three together.
		/// </summary>
		public static string GetCachedString386()
		{
			// The right side of ?? runs only when cachedStrings[386] is null. A non-null slot is
			// returned as stored, even an empty string, and DecodeString(386, 17282, 2) is
			// skipped. The read also needs the array to have more than 386 elements, or it throws
			// before ?? is reached.
			return StringResources.cachedStrings[386] ?? StringResources.DecodeString(386, 17282, 2);
		}

		public static string GetCachedString387()
		{
			// Its second argument follows from the accessor above: 17282 + 2 = 17284. Adding this
			// call's own third argument, 17284 + 13 = 17297, gives the second argument of
			// GetCachedString388.
			return StringResources.cachedStrings[387] ?? StringResources.DecodeString(387, 17284, 13);
		}

		public static string GetCachedString388()
		{
			// Passes 13 like GetCachedString387, so the chain advances by 13 again: 17297 + 13 =
			// 17310, the second argument of GetCachedString389.
			return StringResources.cachedStrings[388] ?? StringResources.DecodeString(388, 17297, 13);
		}

		/// <summary>
		/// Nothing in this method assigns to cachedStrings[389], so a later call skips DecodeString
		/// only if the slot has been made non-null by some other assignment.
		/// </summary>
		public static string GetCachedString389()
		{
			return StringResources.cachedStrings[389] ?? StringResources.DecodeString(389, 17310, 3);
		}

		public static string GetCachedString390()
		{
			return StringResources.cachedStrings[390] ?? StringResources.DecodeString(390, 17313, 4);
		}

		/// <summary>
		/// 17317 + 5 = 17322, the value GetCachedString392 passes as its second argument.
		/// </summary>
		public static string GetCachedString391()
		{
			return StringResources.cachedStrings[391] ?? StringResources.DecodeString(391, 17317, 5);
		}

		public static string GetCachedString392()
		{
			return StringResources.cachedStrings[392] ?? StringResources.DecodeString(392, 17322, 7);
		}

		public static string GetCachedString393()
		{
			return StringResources.cachedStrings[393] ?? StringResources.DecodeString(393, 17329, 6);
		}

		public static string GetCachedString394()
		{
			return StringResources.cachedStrings[394] ?? StringResources.DecodeString(394, 17335, 3);
		}

		/// <summary>
		/// With a third argument of 10, the chain moves from 17338 to 17348, the value
		/// GetCachedString396 passes as its second argument.
		/// </summary>
		public static string GetCachedString395()
		{
			return StringResources.cachedStrings[395] ?? StringResources.DecodeString(395, 17338, 10);
		}

		public static string GetCachedString396()
		{
			return StringResources.cachedStrings[396] ?? StringResources.DecodeString(396, 17348, 4);
		}

		public static string GetCachedString397()
		{
			return StringResources.cachedStrings[397] ?? StringResources.DecodeString(397, 17352, 3);
		}

		public static string GetCachedString398()
		{
			return StringResources.cachedStrings[398] ?? StringResources.DecodeString(398, 17355, 4);
		}

		public static string GetCachedString399()
		{
			return StringResources.cachedStrings[399] ?? StringResources.DecodeString(399, 17359, 4);
		}

		/// <summary>
		/// 2 is the smallest third argument used in this file. Here it moves the chain from 17363
		/// to 17365 for GetCachedString401.
		/// </summary>
		public static string GetCachedString400()
		{
			return StringResources.cachedStrings[400] ?? StringResources.DecodeString(400, 17363, 2);
		}

		public static string GetCachedString401()
		{
			return StringResources.cachedStrings[401] ?? StringResources.DecodeString(401, 17365, 4);
		}

		public static string GetCachedString402()
		{
			return StringResources.cachedStrings[402] ?? StringResources.DecodeString(402, 17369, 7);
		}

		public static string GetCachedString403()
		{
			return StringResources.cachedStrings[403] ?? StringResources.DecodeString(403, 17376, 8);
		}

		/// <summary>
		/// 17384 + 4 = 17388, and GetCachedString405 also passes 4, reaching 17392.
		/// </summary>
		public static string GetCachedString404()
		{
			return StringResources.cachedStrings[404] ?? StringResources.DecodeString(404, 17384, 4);
		}

		public static string GetCachedString405()
		{
			return StringResources.cachedStrings[405] ?? StringResources.DecodeString(405, 17388, 4);
		}

		public static string GetCachedString406()
		{
			return StringResources.cachedStrings[406] ?? StringResources.DecodeString(406, 17392, 7);
		}

		public static string GetCachedString407()
		{
			return StringResources.cachedStrings[407] ?? StringResources.DecodeString(407, 17399, 4);
		}

		public static string GetCachedString408()
		{
			// No lock guards the null test and the DecodeString call. Two threads that find slot
			// 408 null at the same time can therefore each call DecodeString(408, 17403, 9), and
			// each receives what its own call returns.
			return StringResources.cachedStrings[408] ?? StringResources.DecodeString(408, 17403, 9);
		}

		public static string GetCachedString409()
		{
			return StringResources.cachedStrings[409] ?? StringResources.DecodeString(409, 17412, 11);
		}

		/// <summary>
		/// A step of 16: 17423 + 16 = 17439, which is the second argument GetCachedString411
		/// passes.
		/// </summary>
		public static string GetCachedString410()
		{
			return StringResources.cachedStrings[410] ?? StringResources.DecodeString(410, 17423, 16);
		}

		public static string GetCachedString411()
		{
			return StringResources.cachedStrings[411] ?? StringResources.DecodeString(411, 17439, 5);
		}

		public static string GetCachedString412()
		{
			return StringResources.cachedStrings[412] ?? StringResources.DecodeString(412, 17444, 5);
		}

		public static string GetCachedString413()
		{
			return StringResources.cachedStrings[413] ?? StringResources.DecodeString(413, 17449, 8);
		}

		/// <summary>
		/// 17457 + 7 = 17464. GetCachedString415 and GetCachedString416 then each pass 6, reaching
		/// 17476.
		/// </summary>
		public static string GetCachedString414()
		{
			return StringResources.cachedStrings[414] ?? StringResources.DecodeString(414, 17457, 7);
		}

		public static string GetCachedString415()
		{
			return StringResources.cachedStrings[415] ?? StringResources.DecodeString(415, 17464, 6);
		}

		public static string GetCachedString416()
		{
			return StringResources.cachedStrings[416] ?? StringResources.DecodeString(416, 17470, 6);
		}

		public static string GetCachedString417()
		{
			return StringResources.cachedStrings[417] ?? StringResources.DecodeString(417, 17476, 4);
		}

		public static string GetCachedString418()
		{
			// 17480 + 11 = 17491, matching GetCachedString419. Changing this 11 without shifting
			// every later second argument would break the rule that each second argument equals
			// the previous second plus third.
			return StringResources.cachedStrings[418] ?? StringResources.DecodeString(418, 17480, 11);
		}

		public static string GetCachedString419()
		{
			return StringResources.cachedStrings[419] ?? StringResources.DecodeString(419, 17491, 7);
		}

		public static string GetCachedString420()
		{
			return StringResources.cachedStrings[420] ?? StringResources.DecodeString(420, 17498, 10);
		}

		public static string GetCachedString421()
		{
			return StringResources.cachedStrings[421] ?? StringResources.DecodeString(421, 17508, 10);
		}

		public static string GetCachedString422()
		{
			return StringResources.cachedStrings[422] ?? StringResources.DecodeString(422, 17518, 11);
		}

		/// <summary>
		/// 17529 + 9 = 17538 for GetCachedString424.
		/// </summary>
		public static string GetCachedString423()
		{
			return StringResources.cachedStrings[423] ?? StringResources.DecodeString(423, 17529, 9);
		}

		public static string GetCachedString424()
		{
			return StringResources.cachedStrings[424] ?? StringResources.DecodeString(424, 17538, 8);
		}

		public static string GetCachedString425()
		{
			return StringResources.cachedStrings[425] ?? StringResources.DecodeString(425, 17546, 7);
		}

		/// <summary>
		/// Third argument 13, so the following accessor's second argument is 17553 + 13 = 17566.
		/// </summary>
		public static string GetCachedString426()
		{
			return StringResources.cachedStrings[426] ?? StringResources.DecodeString(426, 17553, 13);
		}

		public static string GetCachedString427()
		{
			return StringResources.cachedStrings[427] ?? StringResources.DecodeString(427, 17566, 5);
		}

		public static string GetCachedString428()
		{
			return StringResources.cachedStrings[428] ?? StringResources.DecodeString(428, 17571, 7);
		}

		public static string GetCachedString429()
		{
			return StringResources.cachedStrings[429] ?? StringResources.DecodeString(429, 17578, 8);
		}

		/// <summary>
		/// 17586 + 5 = 17591 for GetCachedString431.
		/// </summary>
		public static string GetCachedString430()
		{
			return StringResources.cachedStrings[430] ?? StringResources.DecodeString(430, 17586, 5);
		}

		public static string GetCachedString431()
		{
			return StringResources.cachedStrings[431] ?? StringResources.DecodeString(431, 17591, 8);
		}

		public static string GetCachedString432()
		{
			return StringResources.cachedStrings[432] ?? StringResources.DecodeString(432, 17599, 7);
		}

		/// <summary>
		/// GetCachedString433 and GetCachedString434 both pass 12, giving two equal steps: 17606 to
		/// 17618, then 17618 to 17630.
		/// </summary>
		public static string GetCachedString433()
		{
			return StringResources.cachedStrings[433] ?? StringResources.DecodeString(433, 17606, 12);
		}

		public static string GetCachedString434()
		{
			return StringResources.cachedStrings[434] ?? StringResources.DecodeString(434, 17618, 12);
		}

		/// <summary>
		/// The 17 here is the largest third argument below slot 657. 17630 + 17 = 17647 for
		/// GetCachedString436.
		/// </summary>
		public static string GetCachedString435()
		{
			return StringResources.cachedStrings[435] ?? StringResources.DecodeString(435, 17630, 17);
		}

		public static string GetCachedString436()
		{
			return StringResources.cachedStrings[436] ?? StringResources.DecodeString(436, 17647, 12);
		}

		public static string GetCachedString437()
		{
			return StringResources.cachedStrings[437] ?? StringResources.DecodeString(437, 17659, 6);
		}

		public static string GetCachedString438()
		{
			return StringResources.cachedStrings[438] ?? StringResources.DecodeString(438, 17665, 8);
		}

		/// <summary>
		/// 17673 + 4 = 17677, after GetCachedString438 stepped by 8 from 17665.
		/// </summary>
		public static string GetCachedString439()
		{
			return StringResources.cachedStrings[439] ?? StringResources.DecodeString(439, 17673, 4);
		}

		public static string GetCachedString440()
		{
			return StringResources.cachedStrings[440] ?? StringResources.DecodeString(440, 17677, 8);
		}

		/// <summary>
		/// Slot 441 has the small step 3 (17685 to 17688), while the next accessor takes 10. The
		/// step size changes from one neighbour to the next and does not follow from the slot
		/// number.
		/// </summary>
		public static string GetCachedString441()
		{
			return StringResources.cachedStrings[441] ?? StringResources.DecodeString(441, 17685, 3);
		}

		public static string GetCachedString442()
		{
			return StringResources.cachedStrings[442] ?? StringResources.DecodeString(442, 17688, 10);
		}

		public static string GetCachedString443()
		{
			return StringResources.cachedStrings[443] ?? StringResources.DecodeString(443, 17698, 3);
		}

		public static string GetCachedString444()
		{
			return StringResources.cachedStrings[444] ?? StringResources.DecodeString(444, 17701, 7);
		}

		public static string GetCachedString445()
		{
			return StringResources.cachedStrings[445] ?? StringResources.DecodeString(445, 17708, 7);
		}

		public static string GetCachedString446()
		{
			return StringResources.cachedStrings[446] ?? StringResources.DecodeString(446, 17715, 7);
		}

		/// <summary>
		/// 17722 + 10 = 17732. The three accessors above it each pass 7, which covers 17701 to
		/// 17722 in equal steps.
		/// </summary>
		public static string GetCachedString447()
		{
			return StringResources.cachedStrings[447] ?? StringResources.DecodeString(447, 17722, 10);
		}

		public static string GetCachedString448()
		{
			return StringResources.cachedStrings[448] ?? StringResources.DecodeString(448, 17732, 8);
		}

		public static string GetCachedString449()
		{
			return StringResources.cachedStrings[449] ?? StringResources.DecodeString(449, 17740, 6);
		}

		/// <summary>
		/// 17746 + 4 = 17750 for GetCachedString451.
		/// </summary>
		public static string GetCachedString450()
		{
			return StringResources.cachedStrings[450] ?? StringResources.DecodeString(450, 17746, 4);
		}

		public static string GetCachedString451()
		{
			return StringResources.cachedStrings[451] ?? StringResources.DecodeString(451, 17750, 8);
		}

		public static string GetCachedString452()
		{
			return StringResources.cachedStrings[452] ?? StringResources.DecodeString(452, 17758, 10);
		}

		/// <summary>
		/// 17768 + 11 = 17779, the second argument of GetCachedString454.
		/// </summary>
		public static string GetCachedString453()
		{
			return StringResources.cachedStrings[453] ?? StringResources.DecodeString(453, 17768, 11);
		}

		public static string GetCachedString454()
		{
			return StringResources.cachedStrings[454] ?? StringResources.DecodeString(454, 17779, 8);
		}

		/// <summary>
		/// 17787 + 10 = 17797 for GetCachedString456.
		/// </summary>
		public static string GetCachedString455()
		{
			return StringResources.cachedStrings[455] ?? StringResources.DecodeString(455, 17787, 10);
		}

		public static string GetCachedString456()
		{
			return StringResources.cachedStrings[456] ?? StringResources.DecodeString(456, 17797, 8);
		}

		public static string GetCachedString457()
		{
			return StringResources.cachedStrings[457] ?? StringResources.DecodeString(457, 17805, 6);
		}

		public static string GetCachedString458()
		{
			return StringResources.cachedStrings[458] ?? StringResources.DecodeString(458, 17811, 6);
		}

		public static string GetCachedString459()
		{
			return StringResources.cachedStrings[459] ?? StringResources.DecodeString(459, 17817, 4);
		}

		/// <summary>
		/// Reading cachedStrings[460] needs the array to have at least 461 elements. A shorter
		/// array makes this line throw IndexOutOfRangeException instead of calling DecodeString.
		/// </summary>
		public static string GetCachedString460()
		{
			return StringResources.cachedStrings[460] ?? StringResources.DecodeString(460, 17821, 4);
		}

		public static string GetCachedString461()
		{
			return StringResources.cachedStrings[461] ?? StringResources.DecodeString(461, 17825, 3);
		}

		public static string GetCachedString462()
		{
			return StringResources.cachedStrings[462] ?? StringResources.DecodeString(462, 17828, 8);
		}

		public static string GetCachedString463()
		{
			return StringResources.cachedStrings[463] ?? StringResources.DecodeString(463, 17836, 6);
		}

		/// <summary>
		/// 17842 + 6 = 17848. GetCachedString463 also passed 6, from 17836.
		/// </summary>
		public static string GetCachedString464()
		{
			return StringResources.cachedStrings[464] ?? StringResources.DecodeString(464, 17842, 6);
		}

		public static string GetCachedString465()
		{
			return StringResources.cachedStrings[465] ?? StringResources.DecodeString(465, 17848, 9);
		}

		/// <summary>
		/// 17857 + 16 = 17873 is handed on to GetCachedString467. The accessor before it moved by 9
		/// from 17848.
		/// </summary>
		public static string GetCachedString466()
		{
			return StringResources.cachedStrings[466] ?? StringResources.DecodeString(466, 17857, 16);
		}

		public static string GetCachedString467()
		{
			return StringResources.cachedStrings[467] ?? StringResources.DecodeString(467, 17873, 4);
		}

		public static string GetCachedString468()
		{
			return StringResources.cachedStrings[468] ?? StringResources.DecodeString(468, 17877, 7);
		}

		public static string GetCachedString469()
		{
			return StringResources.cachedStrings[469] ?? StringResources.DecodeString(469, 17884, 6);
		}

		public static string GetCachedString470()
		{
			return StringResources.cachedStrings[470] ?? StringResources.DecodeString(470, 17890, 8);
		}

		public static string GetCachedString471()
		{
			return StringResources.cachedStrings[471] ?? StringResources.DecodeString(471, 17898, 7);
		}

		/// <summary>
		/// Slots 472, 473 and 474 each pass 5, so their second arguments rise 17905, 17910, 17915,
		/// and the next accessor starts at 17920.
		/// </summary>
		public static string GetCachedString472()
		{
			return StringResources.cachedStrings[472] ?? StringResources.DecodeString(472, 17905, 5);
		}

		public static string GetCachedString473()
		{
			return StringResources.cachedStrings[473] ?? StringResources.DecodeString(473, 17910, 5);
		}

		public static string GetCachedString474()
		{
			return StringResources.cachedStrings[474] ?? StringResources.DecodeString(474, 17915, 5);
		}

		/// <summary>
		/// 17920 + 6 = 17926, and GetCachedString476 also passes 6, reaching 17932.
		/// </summary>
		public static string GetCachedString475()
		{
			return StringResources.cachedStrings[475] ?? StringResources.DecodeString(475, 17920, 6);
		}

		public static string GetCachedString476()
		{
			return StringResources.cachedStrings[476] ?? StringResources.DecodeString(476, 17926, 6);
		}

		/// <summary>
		/// A step of 3 here takes the chain from 17932 to 17935.
		/// </summary>
		public static string GetCachedString477()
		{
			return StringResources.cachedStrings[477] ?? StringResources.DecodeString(477, 17932, 3);
		}

		public static string GetCachedString478()
		{
			return StringResources.cachedStrings[478] ?? StringResources.DecodeString(478, 17935, 7);
		}

		public static string GetCachedString479()
		{
			return StringResources.cachedStrings[479] ?? StringResources.DecodeString(479, 17942, 5);
		}

		public static string GetCachedString480()
		{
			return StringResources.cachedStrings[480] ?? StringResources.DecodeString(480, 17947, 4);
		}

		public static string GetCachedString481()
		{
			return StringResources.cachedStrings[481] ?? StringResources.DecodeString(481, 17951, 4);
		}

		/// <summary>
		/// 17955 + 7 = 17962 for GetCachedString483.
		/// </summary>
		public static string GetCachedString482()
		{
			return StringResources.cachedStrings[482] ?? StringResources.DecodeString(482, 17955, 7);
		}

		public static string GetCachedString483()
		{
			return StringResources.cachedStrings[483] ?? StringResources.DecodeString(483, 17962, 3);
		}

		public static string GetCachedString484()
		{
			return StringResources.cachedStrings[484] ?? StringResources.DecodeString(484, 17965, 6);
		}

		/// <summary>
		/// Another step of 2: 17971 + 2 = 17973, passed by GetCachedString486.
		/// </summary>
		public static string GetCachedString485()
		{
			return StringResources.cachedStrings[485] ?? StringResources.DecodeString(485, 17971, 2);
		}

		public static string GetCachedString486()
		{
			return StringResources.cachedStrings[486] ?? StringResources.DecodeString(486, 17973, 4);
		}

		public static string GetCachedString487()
		{
			return StringResources.cachedStrings[487] ?? StringResources.DecodeString(487, 17977, 5);
		}

		/// <summary>
		/// 17982 + 5 = 17987 for GetCachedString489.
		/// </summary>
		public static string GetCachedString488()
		{
			return StringResources.cachedStrings[488] ?? StringResources.DecodeString(488, 17982, 5);
		}

		public static string GetCachedString489()
		{
			return StringResources.cachedStrings[489] ?? StringResources.DecodeString(489, 17987, 4);
		}

		/// <summary>
		/// 17991 + 6 = 17997. The method is static and takes no arguments, so slot 490 and its
		/// three integers are fixed in the code.
		/// </summary>
		public static string GetCachedString490()
		{
			return StringResources.cachedStrings[490] ?? StringResources.DecodeString(490, 17991, 6);
		}

		public static string GetCachedString491()
		{
			return StringResources.cachedStrings[491] ?? StringResources.DecodeString(491, 17997, 4);
		}

		public static string GetCachedString492()
		{
			return StringResources.cachedStrings[492] ?? StringResources.DecodeString(492, 18001, 8);
		}

		public static string GetCachedString493()
		{
			return StringResources.cachedStrings[493] ?? StringResources.DecodeString(493, 18009, 10);
		}

		/// <summary>
		/// 18019 + 10 = 18029. GetCachedString493 also passed 10, from 18009.
		/// </summary>
		public static string GetCachedString494()
		{
			return StringResources.cachedStrings[494] ?? StringResources.DecodeString(494, 18019, 10);
		}

		public static string GetCachedString495()
		{
			return StringResources.cachedStrings[495] ?? StringResources.DecodeString(495, 18029, 6);
		}

		public static string GetCachedString496()
		{
			return StringResources.cachedStrings[496] ?? StringResources.DecodeString(496, 18035, 5);
		}

		public static string GetCachedString497()
		{
			return StringResources.cachedStrings[497] ?? StringResources.DecodeString(497, 18040, 9);
		}

		/// <summary>
		/// After a step of 9 above (18040 + 9 = 18049), this passes 2, and 18049 + 2 = 18051 goes
		/// to GetCachedString499.
		/// </summary>
		public static string GetCachedString498()
		{
			return StringResources.cachedStrings[498] ?? StringResources.DecodeString(498, 18049, 2);
		}

		public static string GetCachedString499()
		{
			return StringResources.cachedStrings[499] ?? StringResources.DecodeString(499, 18051, 5);
		}

		/// <summary>
		/// 18056 + 9 = 18065 for GetCachedString501. Crossing slot 500 changes nothing: the second
		/// argument keeps rising from the previous accessor, not from the slot number.
		/// </summary>
		public static string GetCachedString500()
		{
			return StringResources.cachedStrings[500] ?? StringResources.DecodeString(500, 18056, 9);
		}

		public static string GetCachedString501()
		{
			return StringResources.cachedStrings[501] ?? StringResources.DecodeString(501, 18065, 11);
		}

		public static string GetCachedString502()
		{
			return StringResources.cachedStrings[502] ?? StringResources.DecodeString(502, 18076, 9);
		}

		/// <summary>
		/// 18085 + 5 = 18090, and GetCachedString504 also passes 5, reaching 18095.
		/// </summary>
		public static string GetCachedString503()
		{
			return StringResources.cachedStrings[503] ?? StringResources.DecodeString(503, 18085, 5);
		}

		public static string GetCachedString504()
		{
			return StringResources.cachedStrings[504] ?? StringResources.DecodeString(504, 18090, 5);
		}

		/// <summary>
		/// The 11 passed here moves the chain from 18095 to 18106.
		/// </summary>
		public static string GetCachedString505()
		{
			return StringResources.cachedStrings[505] ?? StringResources.DecodeString(505, 18095, 11);
		}

		public static string GetCachedString506()
		{
			return StringResources.cachedStrings[506] ?? StringResources.DecodeString(506, 18106, 6);
		}

		public static string GetCachedString507()
		{
			return StringResources.cachedStrings[507] ?? StringResources.DecodeString(507, 18112, 3);
		}

		public static string GetCachedString508()
		{
			return StringResources.cachedStrings[508] ?? StringResources.DecodeString(508, 18115, 7);
		}

		public static string GetCachedString509()
		{
			return StringResources.cachedStrings[509] ?? StringResources.DecodeString(509, 18122, 8);
		}

		public static string GetCachedString510()
		{
			return StringResources.cachedStrings[510] ?? StringResources.DecodeString(510, 18130, 8);
		}

		public static string GetCachedString511()
		{
			return StringResources.cachedStrings[511] ?? StringResources.DecodeString(511, 18138, 8);
		}

		/// <summary>
		/// 18146 + 9 = 18155. The three accessors above it each pass 8, stepping 18122, 18130,
		/// 18138, 18146.
		/// </summary>
		public static string GetCachedString512()
		{
			return StringResources.cachedStrings[512] ?? StringResources.DecodeString(512, 18146, 9);
		}

		public static string GetCachedString513()
		{
			return StringResources.cachedStrings[513] ?? StringResources.DecodeString(513, 18155, 8);
		}

		public static string GetCachedString514()
		{
			return StringResources.cachedStrings[514] ?? StringResources.DecodeString(514, 18163, 4);
		}

		/// <summary>
		/// A step of 2 again: 18167 + 2 = 18169 for GetCachedString516.
		/// </summary>
		public static string GetCachedString515()
		{
			return StringResources.cachedStrings[515] ?? StringResources.DecodeString(515, 18167, 2);
		}

		public static string GetCachedString516()
		{
			return StringResources.cachedStrings[516] ?? StringResources.DecodeString(516, 18169, 9);
		}

		public static string GetCachedString517()
		{
			return StringResources.cachedStrings[517] ?? StringResources.DecodeString(517, 18178, 4);
		}

		public static string GetCachedString518()
		{
			return StringResources.cachedStrings[518] ?? StringResources.DecodeString(518, 18182, 3);
		}

		public static string GetCachedString519()
		{
			return StringResources.cachedStrings[519] ?? StringResources.DecodeString(519, 18185, 8);
		}

		/// <summary>
		/// If cachedStrings itself is null, indexing it throws NullReferenceException here, before
		/// the ?? operator can fall back to DecodeString.
		/// </summary>
		public static string GetCachedString520()
		{
			return StringResources.cachedStrings[520] ?? StringResources.DecodeString(520, 18193, 4);
		}

		public static string GetCachedString521()
		{
			return StringResources.cachedStrings[521] ?? StringResources.DecodeString(521, 18197, 7);
		}

		public static string GetCachedString522()
		{
			return StringResources.cachedStrings[522] ?? StringResources.DecodeString(522, 18204, 4);
		}

		/// <summary>
		/// 18208 + 5 = 18213 for GetCachedString524.
		/// </summary>
		public static string GetCachedString523()
		{
			return StringResources.cachedStrings[523] ?? StringResources.DecodeString(523, 18208, 5);
		}

		public static string GetCachedString524()
		{
			return StringResources.cachedStrings[524] ?? StringResources.DecodeString(524, 18213, 4);
		}

		public static string GetCachedString525()
		{
			return StringResources.cachedStrings[525] ?? StringResources.DecodeString(525, 18217, 5);
		}

		public static string GetCachedString526()
		{
			return StringResources.cachedStrings[526] ?? StringResources.DecodeString(526, 18222, 7);
		}

		public static string GetCachedString527()
		{
			return StringResources.cachedStrings[527] ?? StringResources.DecodeString(527, 18229, 8);
		}

		public static string GetCachedString528()
		{
			return StringResources.cachedStrings[528] ?? StringResources.DecodeString(528, 18237, 4);
		}

		/// <summary>
		/// 18241 + 10 = 18251 for GetCachedString530. That accessor and GetCachedString531 then
		/// each pass 8.
		/// </summary>
		public static string GetCachedString529()
		{
			return StringResources.cachedStrings[529] ?? StringResources.DecodeString(529, 18241, 10);
		}

		public static string GetCachedString530()
		{
			return StringResources.cachedStrings[530] ?? StringResources.DecodeString(530, 18251, 8);
		}

		public static string GetCachedString531()
		{
			return StringResources.cachedStrings[531] ?? StringResources.DecodeString(531, 18259, 8);
		}

		public static string GetCachedString532()
		{
			return StringResources.cachedStrings[532] ?? StringResources.DecodeString(532, 18267, 5);
		}

		public static string GetCachedString533()
		{
			return StringResources.cachedStrings[533] ?? StringResources.DecodeString(533, 18272, 5);
		}

		/// <summary>
		/// Steps 3, 4 and 3 across slots 534 to 536 move the chain 18277, 18280, 18284, 18287.
		/// </summary>
		public static string GetCachedString534()
		{
			return StringResources.cachedStrings[534] ?? StringResources.DecodeString(534, 18277, 3);
		}

		public static string GetCachedString535()
		{
			return StringResources.cachedStrings[535] ?? StringResources.DecodeString(535, 18280, 4);
		}

		public static string GetCachedString536()
		{
			return StringResources.cachedStrings[536] ?? StringResources.DecodeString(536, 18284, 3);
		}

		/// <summary>
		/// 18287 + 6 = 18293, and GetCachedString538 also passes 6, reaching 18299.
		/// </summary>
		public static string GetCachedString537()
		{
			return StringResources.cachedStrings[537] ?? StringResources.DecodeString(537, 18287, 6);
		}

		public static string GetCachedString538()
		{
			return StringResources.cachedStrings[538] ?? StringResources.DecodeString(538, 18293, 6);
		}

		public static string GetCachedString539()
		{
			return StringResources.cachedStrings[539] ?? StringResources.DecodeString(539, 18299, 5);
		}

		/// <summary>
		/// Slots 539, 540 and 541 each pass 5: 18299, 18304, 18309, then 18314 for
		/// GetCachedString542.
		/// </summary>
		public static string GetCachedString540()
		{
			return StringResources.cachedStrings[540] ?? StringResources.DecodeString(540, 18304, 5);
		}

		public static string GetCachedString541()
		{
			return StringResources.cachedStrings[541] ?? StringResources.DecodeString(541, 18309, 5);
		}

		public static string GetCachedString542()
		{
			return StringResources.cachedStrings[542] ?? StringResources.DecodeString(542, 18314, 8);
		}

		public static string GetCachedString543()
		{
			return StringResources.cachedStrings[543] ?? StringResources.DecodeString(543, 18322, 7);
		}

		public static string GetCachedString544()
		{
			return StringResources.cachedStrings[544] ?? StringResources.DecodeString(544, 18329, 5);
		}

		public static string GetCachedString545()
		{
			return StringResources.cachedStrings[545] ?? StringResources.DecodeString(545, 18334, 4);
		}

		/// <summary>
		/// Step 2 from 18338 to 18340. With the 3 and 4 that follow, the next three second
		/// arguments are 18340, 18343 and 18347.
		/// </summary>
		public static string GetCachedString546()
		{
			return StringResources.cachedStrings[546] ?? StringResources.DecodeString(546, 18338, 2);
		}

		public static string GetCachedString547()
		{
			return StringResources.cachedStrings[547] ?? StringResources.DecodeString(547, 18340, 3);
		}

		public static string GetCachedString548()
		{
			return StringResources.cachedStrings[548] ?? StringResources.DecodeString(548, 18343, 4);
		}

		public static string GetCachedString549()
		{
			return StringResources.cachedStrings[549] ?? StringResources.DecodeString(549, 18347, 4);
		}

		/// <summary>
		/// 18351 + 6 = 18357, and GetCachedString551 also passes 6, reaching 18363.
		/// </summary>
		public static string GetCachedString550()
		{
			return StringResources.cachedStrings[550] ?? StringResources.DecodeString(550, 18351, 6);
		}

		public static string GetCachedString551()
		{
			return StringResources.cachedStrings[551] ?? StringResources.DecodeString(551, 18357, 6);
		}

		public static string GetCachedString552()
		{
			return StringResources.cachedStrings[552] ?? StringResources.DecodeString(552, 18363, 7);
		}

		/// <summary>
		/// 18370 + 6 = 18376 for GetCachedString554.
		/// </summary>
		public static string GetCachedString553()
		{
			return StringResources.cachedStrings[553] ?? StringResources.DecodeString(553, 18370, 6);
		}

		/// <summary>
		/// A step of 12 after several short ones: 18376 + 12 = 18388.
		/// </summary>
		public static string GetCachedString554()
		{
			return StringResources.cachedStrings[554] ?? StringResources.DecodeString(554, 18376, 12);
		}

		public static string GetCachedString555()
		{
			return StringResources.cachedStrings[555] ?? StringResources.DecodeString(555, 18388, 2);
		}

		public static string GetCachedString556()
		{
			return StringResources.cachedStrings[556] ?? StringResources.DecodeString(556, 18390, 9);
		}

		/// <summary>
		/// 18399 + 2 = 18401. Slots 555, 557 and 561 all pass 2, each one between larger steps.
		/// </summary>
		public static string GetCachedString557()
		{
			return StringResources.cachedStrings[557] ?? StringResources.DecodeString(557, 18399, 2);
		}

		public static string GetCachedString558()
		{
			return StringResources.cachedStrings[558] ?? StringResources.DecodeString(558, 18401, 4);
		}

		public static string GetCachedString559()
		{
			return StringResources.cachedStrings[559] ?? StringResources.DecodeString(559, 18405, 4);
		}

		public static string GetCachedString560()
		{
			return StringResources.cachedStrings[560] ?? StringResources.DecodeString(560, 18409, 6);
		}

		/// <summary>
		/// 18415 + 2 = 18417 for GetCachedString562.
		/// </summary>
		public static string GetCachedString561()
		{
			return StringResources.cachedStrings[561] ?? StringResources.DecodeString(561, 18415, 2);
		}

		public static string GetCachedString562()
		{
			return StringResources.cachedStrings[562] ?? StringResources.DecodeString(562, 18417, 5);
		}

		/// <summary>
		/// 18422 + 5 = 18427, the same step GetCachedString562 took from 18417.
		/// </summary>
		public static string GetCachedString563()
		{
			return StringResources.cachedStrings[563] ?? StringResources.DecodeString(563, 18422, 5);
		}

		public static string GetCachedString564()
		{
			return StringResources.cachedStrings[564] ?? StringResources.DecodeString(564, 18427, 6);
		}

		public static string GetCachedString565()
		{
			return StringResources.cachedStrings[565] ?? StringResources.DecodeString(565, 18433, 8);
		}

		/// <summary>
		/// The 11 here carries the chain from 18441 to 18452.
		/// </summary>
		public static string GetCachedString566()
		{
			return StringResources.cachedStrings[566] ?? StringResources.DecodeString(566, 18441, 11);
		}

		public static string GetCachedString567()
		{
			return StringResources.cachedStrings[567] ?? StringResources.DecodeString(567, 18452, 3);
		}

		/// <summary>
		/// 18455 + 10 = 18465, after GetCachedString567's step of 3 from 18452.
		/// </summary>
		public static string GetCachedString568()
		{
			return StringResources.cachedStrings[568] ?? StringResources.DecodeString(568, 18455, 10);
		}

		public static string GetCachedString569()
		{
			return StringResources.cachedStrings[569] ?? StringResources.DecodeString(569, 18465, 7);
		}

		public static string GetCachedString570()
		{
			return StringResources.cachedStrings[570] ?? StringResources.DecodeString(570, 18472, 8);
		}

		public static string GetCachedString571()
		{
			return StringResources.cachedStrings[571] ?? StringResources.DecodeString(571, 18480, 7);
		}

		public static string GetCachedString572()
		{
			return StringResources.cachedStrings[572] ?? StringResources.DecodeString(572, 18487, 5);
		}

		public static string GetCachedString573()
		{
			return StringResources.cachedStrings[573] ?? StringResources.DecodeString(573, 18492, 8);
		}

		/// <summary>
		/// 18500 + 9 = 18509 for GetCachedString575.
		/// </summary>
		public static string GetCachedString574()
		{
			return StringResources.cachedStrings[574] ?? StringResources.DecodeString(574, 18500, 9);
		}

		public static string GetCachedString575()
		{
			return StringResources.cachedStrings[575] ?? StringResources.DecodeString(575, 18509, 7);
		}

		public static string GetCachedString576()
		{
			return StringResources.cachedStrings[576] ?? StringResources.DecodeString(576, 18516, 8);
		}

		public static string GetCachedString577()
		{
			return StringResources.cachedStrings[577] ?? StringResources.DecodeString(577, 18524, 7);
		}

		public static string GetCachedString578()
		{
			return StringResources.cachedStrings[578] ?? StringResources.DecodeString(578, 18531, 5);
		}

		/// <summary>
		/// 18536 + 10 = 18546 for GetCachedString580.
		/// </summary>
		public static string GetCachedString579()
		{
			return StringResources.cachedStrings[579] ?? StringResources.DecodeString(579, 18536, 10);
		}

		public static string GetCachedString580()
		{
			return StringResources.cachedStrings[580] ?? StringResources.DecodeString(580, 18546, 4);
		}

		public static string GetCachedString581()
		{
			return StringResources.cachedStrings[581] ?? StringResources.DecodeString(581, 18550, 9);
		}

		public static string GetCachedString582()
		{
			return StringResources.cachedStrings[582] ?? StringResources.DecodeString(582, 18559, 4);
		}

		public static string GetCachedString583()
		{
			return StringResources.cachedStrings[583] ?? StringResources.DecodeString(583, 18563, 4);
		}

		/// <summary>
		/// A step of 10: 18567 to 18577. The next two accessors pass 8 each, reaching 18593.
		/// </summary>
		public static string GetCachedString584()
		{
			return StringResources.cachedStrings[584] ?? StringResources.DecodeString(584, 18567, 10);
		}

		public static string GetCachedString585()
		{
			return StringResources.cachedStrings[585] ?? StringResources.DecodeString(585, 18577, 8);
		}

		/// <summary>
		/// 18585 + 8 = 18593 for GetCachedString587.
		/// </summary>
		public static string GetCachedString586()
		{
			return StringResources.cachedStrings[586] ?? StringResources.DecodeString(586, 18585, 8);
		}

		public static string GetCachedString587()
		{
			return StringResources.cachedStrings[587] ?? StringResources.DecodeString(587, 18593, 6);
		}

		public static string GetCachedString588()
		{
			return StringResources.cachedStrings[588] ?? StringResources.DecodeString(588, 18599, 5);
		}

		public static string GetCachedString589()
		{
			return StringResources.cachedStrings[589] ?? StringResources.DecodeString(589, 18604, 8);
		}

		/// <summary>
		/// 18612 + 4 = 18616. Slots 591 to 593 then each pass 6, ending at 18634.
		/// </summary>
		public static string GetCachedString590()
		{
			return StringResources.cachedStrings[590] ?? StringResources.DecodeString(590, 18612, 4);
		}

		public static string GetCachedString591()
		{
			return StringResources.cachedStrings[591] ?? StringResources.DecodeString(591, 18616, 6);
		}

		public static string GetCachedString592()
		{
			return StringResources.cachedStrings[592] ?? StringResources.DecodeString(592, 18622, 6);
		}

		/// <summary>
		/// 18628 + 6 = 18634 for GetCachedString594.
		/// </summary>
		public static string GetCachedString593()
		{
			return StringResources.cachedStrings[593] ?? StringResources.DecodeString(593, 18628, 6);
		}

		public static string GetCachedString594()
		{
			return StringResources.cachedStrings[594] ?? StringResources.DecodeString(594, 18634, 7);
		}

		public static string GetCachedString595()
		{
			return StringResources.cachedStrings[595] ?? StringResources.DecodeString(595, 18641, 6);
		}

		/// <summary>
		/// Slots 596 and 597 pass 12 and 14: 18647 + 12 = 18659, then 18659 + 14 = 18673.
		/// </summary>
		public static string GetCachedString596()
		{
			return StringResources.cachedStrings[596] ?? StringResources.DecodeString(596, 18647, 12);
		}

		public static string GetCachedString597()
		{
			return StringResources.cachedStrings[597] ?? StringResources.DecodeString(597, 18659, 14);
		}

		public static string GetCachedString598()
		{
			return StringResources.cachedStrings[598] ?? StringResources.DecodeString(598, 18673, 7);
		}

		public static string GetCachedString599()
		{
			return StringResources.cachedStrings[599] ?? StringResources.DecodeString(599, 18680, 12);
		}

		/// <summary>
		/// 18692 + 3 = 18695. Like every other accessor, this one returns a non-null slot directly,
		/// so DecodeString's second and third arguments matter only on the null path.
		/// </summary>
		public static string GetCachedString600()
		{
			return StringResources.cachedStrings[600] ?? StringResources.DecodeString(600, 18692, 3);
		}

		public static string GetCachedString601()
		{
			return StringResources.cachedStrings[601] ?? StringResources.DecodeString(601, 18695, 5);
		}

		public static string GetCachedString602()
		{
			return StringResources.cachedStrings[602] ?? StringResources.DecodeString(602, 18700, 6);
		}

		public static string GetCachedString603()
		{
			return StringResources.cachedStrings[603] ?? StringResources.DecodeString(603, 18706, 4);
		}

		public static string GetCachedString604()
		{
			return StringResources.cachedStrings[604] ?? StringResources.DecodeString(604, 18710, 8);
		}

		/// <summary>
		/// 18718 + 4 = 18722 for GetCachedString606.
		/// </summary>
		public static string GetCachedString605()
		{
			return StringResources.cachedStrings[605] ?? StringResources.DecodeString(605, 18718, 4);
		}

		public static string GetCachedString606()
		{
			return StringResources.cachedStrings[606] ?? StringResources.DecodeString(606, 18722, 5);
		}

		public static string GetCachedString607()
		{
			return StringResources.cachedStrings[607] ?? StringResources.DecodeString(607, 18727, 3);
		}

		public static string GetCachedString608()
		{
			return StringResources.cachedStrings[608] ?? StringResources.DecodeString(608, 18730, 7);
		}

		public static string GetCachedString609()
		{
			return StringResources.cachedStrings[609] ?? StringResources.DecodeString(609, 18737, 8);
		}

		/// <summary>
		/// 18745 + 8 = 18753. GetCachedString609 also stepped by 8, from 18737.
		/// </summary>
		public static string GetCachedString610()
		{
			return StringResources.cachedStrings[610] ?? StringResources.DecodeString(610, 18745, 8);
		}

		public static string GetCachedString611()
		{
			return StringResources.cachedStrings[611] ?? StringResources.DecodeString(611, 18753, 6);
		}

		public static string GetCachedString612()
		{
			return StringResources.cachedStrings[612] ?? StringResources.DecodeString(612, 18759, 9);
		}

		public static string GetCachedString613()
		{
			return StringResources.cachedStrings[613] ?? StringResources.DecodeString(613, 18768, 3);
		}

		/// <summary>
		/// A step of 11 from 18771 to 18782, after GetCachedString613's step of 3.
		/// </summary>
		public static string GetCachedString614()
		{
			return StringResources.cachedStrings[614] ?? StringResources.DecodeString(614, 18771, 11);
		}

		public static string GetCachedString615()
		{
			return StringResources.cachedStrings[615] ?? StringResources.DecodeString(615, 18782, 7);
		}

		public static string GetCachedString616()
		{
			return StringResources.cachedStrings[616] ?? StringResources.DecodeString(616, 18789, 9);
		}

		/// <summary>
		/// Slots 617, 618 and 619 each pass 4: 18798, 18802, 18806, then 18810 for
		/// GetCachedString620.
		/// </summary>
		public static string GetCachedString617()
		{
			return StringResources.cachedStrings[617] ?? StringResources.DecodeString(617, 18798, 4);
		}

		public static string GetCachedString618()
		{
			return StringResources.cachedStrings[618] ?? StringResources.DecodeString(618, 18802, 4);
		}

		public static string GetCachedString619()
		{
			return StringResources.cachedStrings[619] ?? StringResources.DecodeString(619, 18806, 4);
		}

		public static string GetCachedString620()
		{
			return StringResources.cachedStrings[620] ?? StringResources.DecodeString(620, 18810, 9);
		}

		/// <summary>
		/// Steps of 13 here and then 15 in GetCachedString622 move the chain 18819, 18832, 18847.
		/// </summary>
		public static string GetCachedString621()
		{
			return StringResources.cachedStrings[621] ?? StringResources.DecodeString(621, 18819, 13);
		}

		public static string GetCachedString622()
		{
			return StringResources.cachedStrings[622] ?? StringResources.DecodeString(622, 18832, 15);
		}

		/// <summary>
		/// 18847 + 2 = 18849. This is the last step of 2 in the file.
		/// </summary>
		public static string GetCachedString623()
		{
			return StringResources.cachedStrings[623] ?? StringResources.DecodeString(623, 18847, 2);
		}

		public static string GetCachedString624()
		{
			return StringResources.cachedStrings[624] ?? StringResources.DecodeString(624, 18849, 3);
		}

		public static string GetCachedString625()
		{
			return StringResources.cachedStrings[625] ?? StringResources.DecodeString(625, 18852, 8);
		}

		/// <summary>
		/// 18860 + 11 = 18871. GetCachedString627 and GetCachedString628 then each pass 9, reaching
		/// 18889.
		/// </summary>
		public static string GetCachedString626()
		{
			return StringResources.cachedStrings[626] ?? StringResources.DecodeString(626, 18860, 11);
		}

		public static string GetCachedString627()
		{
			return StringResources.cachedStrings[627] ?? StringResources.DecodeString(627, 18871, 9);
		}

		public static string GetCachedString628()
		{
			return StringResources.cachedStrings[628] ?? StringResources.DecodeString(628, 18880, 9);
		}

		/// <summary>
		/// 18889 + 11 = 18900 for GetCachedString630.
		/// </summary>
		public static string GetCachedString629()
		{
			return StringResources.cachedStrings[629] ?? StringResources.DecodeString(629, 18889, 11);
		}

		public static string GetCachedString630()
		{
			return StringResources.cachedStrings[630] ?? StringResources.DecodeString(630, 18900, 4);
		}

		public static string GetCachedString631()
		{
			return StringResources.cachedStrings[631] ?? StringResources.DecodeString(631, 18904, 5);
		}

		/// <summary>
		/// A step of 16: 18909 + 16 = 18925.
		/// </summary>
		public static string GetCachedString632()
		{
			return StringResources.cachedStrings[632] ?? StringResources.DecodeString(632, 18909, 16);
		}

		public static string GetCachedString633()
		{
			return StringResources.cachedStrings[633] ?? StringResources.DecodeString(633, 18925, 7);
		}

		public static string GetCachedString634()
		{
			return StringResources.cachedStrings[634] ?? StringResources.DecodeString(634, 18932, 6);
		}

		/// <summary>
		/// Slots 635, 636 and 637 pass 14, 11 and 14, moving the chain 18938, 18952, 18963, 18977.
		/// </summary>
		public static string GetCachedString635()
		{
			return StringResources.cachedStrings[635] ?? StringResources.DecodeString(635, 18938, 14);
		}

		public static string GetCachedString636()
		{
			return StringResources.cachedStrings[636] ?? StringResources.DecodeString(636, 18952, 11);
		}

		public static string GetCachedString637()
		{
			return StringResources.cachedStrings[637] ?? StringResources.DecodeString(637, 18963, 14);
		}

		public static string GetCachedString638()
		{
			return StringResources.cachedStrings[638] ?? StringResources.DecodeString(638, 18977, 5);
		}

		public static string GetCachedString639()
		{
			return StringResources.cachedStrings[639] ?? StringResources.DecodeString(639, 18982, 5);
		}

		/// <summary>
		/// 18987 + 4 = 18991. Every step from here through slot 656 lies between 4 and 9.
		/// </summary>
		public static string GetCachedString640()
		{
			return StringResources.cachedStrings[640] ?? StringResources.DecodeString(640, 18987, 4);
		}

		public static string GetCachedString641()
		{
			return StringResources.cachedStrings[641] ?? StringResources.DecodeString(641, 18991, 5);
		}

		public static string GetCachedString642()
		{
			return StringResources.cachedStrings[642] ?? StringResources.DecodeString(642, 18996, 5);
		}

		public static string GetCachedString643()
		{
			return StringResources.cachedStrings[643] ?? StringResources.DecodeString(643, 19001, 6);
		}

		/// <summary>
		/// 19007 + 9 = 19016 for GetCachedString645.
		/// </summary>
		public static string GetCachedString644()
		{
			return StringResources.cachedStrings[644] ?? StringResources.DecodeString(644, 19007, 9);
		}

		/// <summary>
		/// 19016 + 7 = 19023, and GetCachedString646 also passes 7, reaching 19030.
		/// </summary>
		public static string GetCachedString645()
		{
			return StringResources.cachedStrings[645] ?? StringResources.DecodeString(645, 19016, 7);
		}

		public static string GetCachedString646()
		{
			return StringResources.cachedStrings[646] ?? StringResources.DecodeString(646, 19023, 7);
		}

		public static string GetCachedString647()
		{
			return StringResources.cachedStrings[647] ?? StringResources.DecodeString(647, 19030, 4);
		}

		public static string GetCachedString648()
		{
			return StringResources.cachedStrings[648] ?? StringResources.DecodeString(648, 19034, 4);
		}

		public static string GetCachedString649()
		{
			return StringResources.cachedStrings[649] ?? StringResources.DecodeString(649, 19038, 8);
		}

		/// <summary>
		/// 19046 + 5 = 19051. The accessors after it pass only 4 or 5 until slot 656.
		/// </summary>
		public static string GetCachedString650()
		{
			return StringResources.cachedStrings[650] ?? StringResources.DecodeString(650, 19046, 5);
		}

		public static string GetCachedString651()
		{
			return StringResources.cachedStrings[651] ?? StringResources.DecodeString(651, 19051, 4);
		}

		/// <summary>
		/// 19055 + 4 = 19059 for GetCachedString653.
		/// </summary>
		public static string GetCachedString652()
		{
			return StringResources.cachedStrings[652] ?? StringResources.DecodeString(652, 19055, 4);
		}

		public static string GetCachedString653()
		{
			return StringResources.cachedStrings[653] ?? StringResources.DecodeString(653, 19059, 5);
		}

		public static string GetCachedString654()
		{
			return StringResources.cachedStrings[654] ?? StringResources.DecodeString(654, 19064, 4);
		}

		public static string GetCachedString655()
		{
			return StringResources.cachedStrings[655] ?? StringResources.DecodeString(655, 19068, 5);
		}

		public static string GetCachedString656()
		{
			return StringResources.cachedStrings[656] ?? StringResources.DecodeString(656, 19073, 4);
		}

		/// <summary>
		/// 19077 comes from GetCachedString656 (19073 + 4). The 19 here is the second-largest third
		/// argument, and 19077 + 19 = 19096 feeds GetCachedString658.
		/// </summary>
		public static string GetCachedString657()
		{
			return StringResources.cachedStrings[657] ?? StringResources.DecodeString(657, 19077, 19);
		}

		/// <summary>
		/// This is the highest slot read in the file, so cachedStrings needs at least 659 elements
		/// for every accessor here to index without throwing. Its 23 is the largest third argument,
		/// and 19096 + 23 = 19119 ends the chain. 19119 - 17282 = 1837, which equals the sum of all
		/// 273 third arguments.
		/// </summary>
		public static string GetCachedString658()
		{
			// Returns slot 658 when it is non-null, otherwise whatever DecodeString(658, 19096,
			// 23) returns, passed through with no further check.
			return StringResources.cachedStrings[658] ?? StringResources.DecodeString(658, 19096, 23);
		}
	}
}
