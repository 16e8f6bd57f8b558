/*
 * Translates BiddingItemStages values to Russian display names and back, and supplies the full
 * list of those names. The three members share one set of sixteen strings written out three times:
 * GetNameByValue and GetByName are inverses for the sixteen named stages, and GetList returns them
 * in the same order as the switch cases. Adding or renaming a stage means editing all three places
 * identically; otherwise a name taken from GetList would map back to None.
 */
using System.Collections.Generic;

namespace GARTARO.Domain
{
	public static class BiddingItemStagesExtensions
	{
		/// <summary>
		/// Falls back to null for None and for any value not listed, including an integer cast to
		/// the enum outside its defined members.
		/// </summary>
		public static string GetNameByValue(this BiddingItemStages stage)
		{
			switch (stage)
			{
				case BiddingItemStages.Inventory:
					return "Инвентаризация";
				case BiddingItemStages.Miss:
					return "Зарегистрировано отсутствие";
				case BiddingItemStages.Exit:
					return "Выбыло из конкурсной массы";
				case BiddingItemStages.DeterminationSaleTerms:
					return "Определение условий продажи";
				case BiddingItemStages.WithoutBidding:
					return "Продажа без торгов";
				case BiddingItemStages.BidderIdentifiedWithoutBidding:
					return "Определён покупатель без торгов";
				case BiddingItemStages.Sold:
					return "Продано";
				case BiddingItemStages.FirstAuction:
					return "Первые торги";
				case BiddingItemStages.FirstAuctionCompleted:
					return "Первые торги завершены";
				case BiddingItemStages.HasBidderOnFirstAuction:
					return "Определён покупатель в первых торгах";
				case BiddingItemStages.RepeatAuction:
					return "Повторные торги";
				case BiddingItemStages.RepeatAuctionCompleted:
					return "Повторные торги завершены";
				case BiddingItemStages.HasBidderOnRepeatAuction:
					return "Определён покупатель в повторных торгах";
				case BiddingItemStages.PublicOffer:
					return "Публичное предложение";
				case BiddingItemStages.PublicOfferCompleted:
					return "Публичное предложение завершено";
				case BiddingItemStages.HasBidderOnPublicOffer:
					return "Определён покупатель в публичном предложении";
				default:
					return null;
			}
		}

		/// <summary>
		/// Compares exactly and case-sensitively against the same literals as above; null or
		/// unmatched text gives None rather than throwing, so None also serves as the not-found
		/// result.
		/// </summary>
		public static BiddingItemStages GetByName(string name)
		{
			switch (name)
			{
				case "Инвентаризация":
					return BiddingItemStages.Inventory;
				case "Зарегистрировано отсутствие":
					return BiddingItemStages.Miss;
				case "Выбыло из конкурсной массы":
					return BiddingItemStages.Exit;
				case "Определение условий продажи":
					return BiddingItemStages.DeterminationSaleTerms;
				case "Продажа без торгов":
					return BiddingItemStages.WithoutBidding;
				case "Определён покупатель без торгов":
					return BiddingItemStages.BidderIdentifiedWithoutBidding;
				case "Продано":
					return BiddingItemStages.Sold;
				case "Первые торги":
					return BiddingItemStages.FirstAuction;
				case "Первые торги завершены":
					return BiddingItemStages.FirstAuctionCompleted;
				case "Определён покупатель в первых торгах":
					return BiddingItemStages.HasBidderOnFirstAuction;
				case "Повторные торги":
					return BiddingItemStages.RepeatAuction;
				case "Повторные торги завершены":
					return BiddingItemStages.RepeatAuctionCompleted;
				case "Определён покупатель в повторных торгах":
					return BiddingItemStages.HasBidderOnRepeatAuction;
				case "Публичное предложение":
					return BiddingItemStages.PublicOffer;
				case "Публичное предложение завершено":
					return BiddingItemStages.PublicOfferCompleted;
				case "Определён покупатель в публичном предложении":
					return BiddingItemStages.HasBidderOnPublicOffer;
				default:
					return BiddingItemStages.None;
			}
		}

		/// <summary>
		/// Builds a new List on each call, so a caller that casts and changes it cannot affect
		/// other callers. None has no entry, so passing any item to GetByName yields a real stage.
		/// </summary>
		public static IEnumerable<string> GetList()
		{
			return new List<string>
			{
				"Инвентаризация",
				"Зарегистрировано отсутствие",
				"Выбыло из конкурсной массы",
				"Определение условий продажи",
				"Продажа без торгов",
				"Определён покупатель без торгов",
				"Продано",
				"Первые торги",
				"Первые торги завершены",
				"Определён покупатель в первых торгах",
				"Повторные торги",
				"Повторные торги завершены",
				"Определён покупатель в повторных торгах",
				"Публичное предложение",
				"Публичное предложение завершено",
				"Определён покупатель в публичном предложении"
			};
		}
	}
}
