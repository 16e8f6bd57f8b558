/*
 * Builds an ActionList of property lines for the procedure's work id: one ActionInfo per asset
 * with a status, and one per debtor account row with a channel. Asset names get identifying
 * details appended according to the asset group. Account rows get a computed balance in the name.
 * Both loops read through one EntityRepository on DbConnectionManager.Connection and add to the
 * same list, assets first.
 */
namespace Reports2
{
	using App.Data4;
	using App.Data5;
	using App.Resources;
	using BankCards;
	using CreditorRegistry;
	using OBVEVO.Domain.ItemInfo;
	using System.Collections.Generic;
	using System.Web.Script.Serialization;

	internal class ItemReportBuilder
	{
		public static ActionList BuildItems(ManagerProcedureDataSet.ManagerProcedureRow request)
		{
			EntityRepository DAO = new EntityRepository(DbConnectionManager.Connection);

			// The entity is loaded by IdentifierValue4, and its ItemList rows are the assets.
			DebtAccount activeWork = DAO.LoadEntity(request.IdentifierValue4);
			List<ActionInfo> debtorSearchObjects = new List<ActionInfo>();

			var realEstateItems = activeWork.ItemList;
			foreach (DebtAccount.ItemListRow RealEstate in realEstateItems)
			{
				// Assets with a null or empty StatusKey are left out, and the status becomes the
				// line's Description.
				if (!RealEstate.IsStatusKeyNull())
				{
					if (!RealEstate.IsStatusKeyNull() && string.IsNullOrEmpty(RealEstate.StatusKey))
					{
						continue;
					}

					// IsOther assets use Description as the name, with no details appended.
					if (RealEstate.IsOther)
					{
						ActionInfo ObD = new ActionInfo();
						ObD.Name = RealEstate.Description;
						ObD.Description = RealEstate.StatusKey;
						debtorSearchObjects.Add(ObD);
					}
					else
					{
						ActionInfo obD = new ActionInfo();
						obD.Name = RealEstate.Name;
						// For the seven groups listed here, the registration number and VIN are
						// appended behind localized labels, each only when not null.
						if (RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Transport) || RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Equipment) || RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Others) || RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Resources) || RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.IncompleteProduction) || RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FinishedProducts) || RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.FloatingOthers))
						{
							if (!RealEstate.IsRegNumberNull())
							{
								obD.Name = obD.Name + StringTable.GetRegNumber() + RealEstate.RegNumber;
							}
							if (!RealEstate.IsVinNull())
							{
								obD.Name = obD.Name + StringTable.GetIdent() + RealEstate.Vin;
							}
						}
						else if (RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Buildings) || RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.Constructions) || RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.LandPlot) || RealEstate.ItemType == RecordHelper.GetEnumGuid(RecordHelper.AssetGroup.InsulatedSpace))
						{
							// For buildings, constructions, land plots and insulated space, the
							// JSON in RealEstateInfo is deserialized. KadastrNumber, Appointment,
							// SquareObject (only when above zero) and Address are then appended in
							// that order, each behind its localized label. Other groups keep the
							// bare Name.
							if (!RealEstate.IsRealEstateInfoNull())
							{
								JavaScriptSerializer serializer = new JavaScriptSerializer();
								RealEstateInfo deserializeIteam = serializer.Deserialize<RealEstateInfo>(RealEstate.RealEstateInfo);
								if (!string.IsNullOrEmpty(deserializeIteam.KadastrNumber))
								{
									obD.Name = obD.Name + StringTable.GetKadastr() + deserializeIteam.KadastrNumber;
								}
								if (!string.IsNullOrEmpty(deserializeIteam.Appointment))
								{
									obD.Name = obD.Name + StringTable.GetAppointment() + deserializeIteam.Appointment;
								}
								if (deserializeIteam.SquareObject > 0)
								{
									obD.Name = obD.Name + StringTable.GetSquare() + deserializeIteam.SquareObject;
								}
								if (!string.IsNullOrEmpty(deserializeIteam.Address))
								{
									obD.Name = obD.Name + StringTable.GetAddress() + deserializeIteam.Address;
								}
							}
						}
						obD.Description = RealEstate.StatusKey;
						debtorSearchObjects.Add(obD);
					}
				}
			}

			// The debtor rows for the same id supply the account lines.
			var cashboxCheckingAccount = DAO.LoadDetails(request.IdentifierValue4).Debtors;
			foreach (DebtorsDataSet.DebtorsRow CashboxChecking in cashboxCheckingAccount)
			{
				// Rows with a null or empty Channel are skipped, and Channel becomes the
				// Description.
				if (!CashboxChecking.IsChannelNull())
				{
					if (CashboxChecking.IsChannelNull() || string.IsNullOrEmpty(CashboxChecking.Channel))
					{
						continue;
					}
					ActionInfo debtorSearch = new ActionInfo();

					// Flagged rows show zero. Otherwise Interest, Ceiling and Limit are subtracted
					// when present, so Balance 1000, Interest 100, Limit 50 and Ceiling null give
					// 850.
					double sum = CashboxChecking.Balance;
					if (CashboxChecking.IsFlagged)
					{
						sum = 0.0;
					}
					else
					{
						if (!CashboxChecking.IsInterestNull())
						{
							sum -= CashboxChecking.Interest;
						}
						if (!CashboxChecking.IsCeilingNull())
						{
							sum -= CashboxChecking.Ceiling;
						}
						if (!CashboxChecking.IsLimitNull())
						{
							sum -= CashboxChecking.Limit;
						}
					}
					// The double is concatenated with the current culture's number formatting, so
					// its decimal separator follows that culture.
					debtorSearch.Name = StringTable.GetSum() + sum + StringTable.GetBank_Name() + CashboxChecking.Code;
					debtorSearch.Description = CashboxChecking.Channel;
					debtorSearchObjects.Add(debtorSearch);
				}
			}
			return new ActionList
			{
				Actions = debtorSearchObjects
			};
		}
	}

}
