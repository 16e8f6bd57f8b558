/*
 * Orders creditor rows ascending by Number, then ModifiedDate, then Rank, moving to the next key
 * only on a tie; a missing value becomes -1 or DateTime.MinValue before comparing.
 */
namespace Reports {
	using System;
	using System.Collections.Generic;
	using System.Runtime.InteropServices;
	
	[ComVisible(true)] public class RecordComparer : IComparer<global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2> {
		public RecordComparer() {
		}
		public int Compare(global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2 left,global::CreditorRegistry.CreditorRegistryDataSet.CreditorRow2 right) {
			// When IsColBNull is true the number stays -1, so two missing numbers tie with each
			// other and with a stored -1.
			long leftNumber = -1L; if(!(left.IsColBNull())) leftNumber=left.Number;
			long rightNumber = -1L; if(!(right.IsColBNull())) rightNumber=right.Number;
			if(leftNumber == rightNumber) {
			DateTime leftDate = DateTime.MinValue; if(!(left.IsColcNull())) leftDate=left.ModifiedDate;
			DateTime rightDate = DateTime.MinValue; if(!(right.IsColcNull())) rightDate=right.ModifiedDate;
			// Example: both rows numbered 5 with equal dates are ordered by rank.
			if(DateTime.Compare(leftDate,rightDate) == 0) {
			long leftRank = -1L; if(!(left.IsColINull())) leftRank=left.Rank;
			long rightRank = -1L; if(!(right.IsColINull())) rightRank=right.Rank;
			return leftRank.CompareTo(rightRank);
			}
			else return DateTime.Compare(leftDate,rightDate);
			}
			else return leftNumber.CompareTo(rightNumber);
			
		}
	}
	}
