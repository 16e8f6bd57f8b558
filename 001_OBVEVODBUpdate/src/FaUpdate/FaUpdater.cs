/*
 * Converts every stored financial analysis from the old balance layout (fields such as b110 or
 * r010) to the new one (fields such as b1110 or b2110) and saves the converted rows. Update walks
 * all analyses; for each it reads the old balance rows, builds one new row per old row by copying,
 * summing or zeroing fields, passes it through CheckValues to recompute the subtotal fields, and
 * saves that analysis's new rows with FinanalizDataBO.Create. Alongside, it builds an
 * ArchiveAnalyse per analysis with its id and dates as strings and hands the collected list to
 * SaveArcihveBalances once the loop is done. GetOldBalancesDictionary separately flattens an old
 * row into a map keyed by the old field names.
 */
using System;
using System.Collections.Generic;
using Newtonsoft.Json;
using System.Web.Script.Serialization;
using OBVEVO.Data.BO.FA;
using OBVEVO.Data;
using System.Diagnostics;
using OBVEVO.Common;
namespace OBVEVO.DBUpdate.FaUpdate
{
	/// <summary>
	/// Holds one analysis's id and its three dates, stored as strings produced by
	/// ToShortDateString, so their format follows the current culture.
	/// </summary>
	public class ArchiveAnalyse
	{
		public Guid id { get; set; }

		public string DateCreated { get; set; }

		public string DateStart { get; set; }

		public string DateFinish { get; set; }

		public List<OBVEVO.Domain.FA.App.ПервичныеБалансыМодель> OldBalances { get; set; }
	}

	public class FaUpdater
	{
		/// <summary>
		/// Hides the backing field in the debugger so only the ManagerID property is shown.
		/// </summary>
		[DebuggerBrowsable(DebuggerBrowsableState.Never)]
		private Guid _managerID;

		public Guid ManagerID
		{
			get { return _managerID; }
			set { _managerID = value; }
		}

		public FaUpdater(Guid managerID)
		{
			ManagerID = managerID;
		}

		public void Update()
		{
			// Each analysis is processed and saved on its own, so analyses converted before an
			// exception have already been passed to Create.
			FinanalizDS finanalizAnalyzes = FinanalizBO.GetAll();

			List<ArchiveAnalyse> archiveAnalyses = new List<ArchiveAnalyse>();

			foreach (FinanalizDS.FinanalizRow finanalizAnalyze in finanalizAnalyzes.Finanaliz)
			{
				FinanalizDataDS balances = FinanalizDataBOold.GetList(finanalizAnalyze.finanaliz_id);

				// A fresh DataSet per analysis means each Create call receives only that
				// analysis's rows.
				FInanalizDataNbDS newBalances = new FInanalizDataNbDS();

				ArchiveAnalyse archiveAnalyse = new ArchiveAnalyse();
				archiveAnalyse.id = finanalizAnalyze.finanaliz_id;
				archiveAnalyse.DateStart = finanalizAnalyze.date_start.ToShortDateString();
				archiveAnalyse.DateFinish = finanalizAnalyze.date_finish.ToShortDateString();
				archiveAnalyse.DateCreated = finanalizAnalyze.date_created.ToShortDateString();

				List<OBVEVO.Domain.FA.App.ПервичныеБалансыМодель> archiveAnalyseBalances = new List<OBVEVO.Domain.FA.App.ПервичныеБалансыМодель>();

				foreach (FinanalizDataDS.FinanalizDataRow oldBalances in balances.FinanalizData)
				{
					FInanalizDataNbDS.FinanalizDataNbRow newBalance = FinanalizDataBO.NewFinanalizRow(newBalances);

					// Most new fields copy one old field, some sum several and fields with no old
					// counterpart get 0; for example b240 = 10, b230 = 5 and b231 = 2 give b1230 =
					// 17. Total fields assigned here (b1100, b1200, b1600, b1300, b1400, b1500,
					// b1700, b2100 through b2500) are overwritten by CheckValues.
					newBalance.date_pick = oldBalances.date_pick;

					newBalance.b1110 = oldBalances.b110;
					newBalance.b1120 = 0;
					newBalance.b1130 = 0;
					newBalance.b1140 = 0;
					newBalance.b1150 = oldBalances.b120 + oldBalances.b130;
					newBalance.b1160 = oldBalances.b135;
					newBalance.b1170 = oldBalances.b140;
					newBalance.b1180 = oldBalances.b145;
					newBalance.b1190 = oldBalances.b150;
					newBalance.b1100 = oldBalances.b190;
					newBalance.b1210 = oldBalances.b210;
					newBalance.b1220 = oldBalances.b220;
					newBalance.b1230 = oldBalances.b240 + oldBalances.b230 + oldBalances.b231;
					newBalance.b1240 = oldBalances.b250;
					newBalance.b1250 = oldBalances.b260;
					newBalance.b1260 = oldBalances.b270;
					newBalance.b1200 = oldBalances.b290;
					newBalance.b1600 = oldBalances.b300;
					newBalance.b1310 = oldBalances.b410;
					newBalance.b1320 = oldBalances.b411;
					newBalance.b1340 = oldBalances.b420;
					newBalance.b1350 = 0;
					newBalance.b1360 = oldBalances.b430;
					newBalance.b1370 = oldBalances.b470;
					newBalance.b1300 = oldBalances.b490;
					newBalance.b1410 = oldBalances.b510;
					newBalance.b1420 = oldBalances.b515;
					newBalance.b1430 = 0;
					newBalance.b1450 = oldBalances.b520;
					newBalance.b1400 = oldBalances.b590;
					newBalance.b1510 = oldBalances.b610;
					newBalance.b1520 = oldBalances.b620;
					newBalance.b1530 = oldBalances.b640;
					newBalance.b1540 = oldBalances.b650;
					newBalance.b1550 = oldBalances.b660;
					newBalance.b1500 = oldBalances.b690;
					newBalance.b1700 = oldBalances.b700;

					newBalance.b2110 = oldBalances.r010;
					newBalance.b2120 = oldBalances.r020;
					newBalance.b2100 = oldBalances.r029;
					newBalance.b2210 = oldBalances.r030;
					newBalance.b2220 = oldBalances.r040;
					newBalance.b2200 = oldBalances.r050;
					newBalance.b2310 = oldBalances.r080;
					newBalance.b2320 = oldBalances.r060;
					newBalance.b2330 = oldBalances.r070;
					newBalance.b2340 = oldBalances.r090;
					newBalance.b2350 = oldBalances.r100;
					newBalance.b2300 = oldBalances.r140;
					newBalance.b2410 = oldBalances.r150;
					newBalance.b2421 = oldBalances.r200;
					newBalance.b2430 = oldBalances.r142;
					newBalance.b2450 = oldBalances.r141;
					newBalance.b2460 = 0;
					newBalance.b2400 = oldBalances.r190;
					newBalance.b2510 = 0;
					newBalance.b2520 = 0;
					newBalance.b2500 = 0;
					newBalance.b2900 = 0;
					newBalance.b2910 = 0;
					newBalance.lease = oldBalances.lease;
					newBalance.cr90 = oldBalances.cr90;
					// The analysis id and data_id are carried over, so each new row keeps the
					// identifiers of the old row it came from.
					newBalance.finanaliz_id = oldBalances.finanaliz_id;
					newBalance.data_id = oldBalances.data_id;

					// CheckValues edits the row in place and returns it, so the added row already
					// holds the recomputed totals.
					newBalances.FinanalizDataNb.AddFinanalizDataNbRow(CheckValues(newBalance));
				}

				FinanalizDataBO.Create(newBalances);

				archiveAnalyse.OldBalances = archiveAnalyseBalances;
				archiveAnalyses.Add(archiveAnalyse);
			}

			// Called once, after every analysis has been converted and saved.
			SaveArcihveBalances(archiveAnalyses);
		}

		/// <summary>
		/// Recomputes each subtotal from its parts, in an order where every total is computed
		/// before anything that uses it: b1100 and b1200 before b1600, b1300, b1400 and b1500
		/// before b1700, and the chain b2100, b2200, b2300, b2400, b2500. Example: b2110 = 100,
		/// b2120 = 60, b2210 = 5 and b2220 = 10 give b2100 = 40 and b2200 = 25.
		/// </summary>
		private FInanalizDataNbDS.FinanalizDataNbRow CheckValues(FInanalizDataNbDS.FinanalizDataNbRow Row)
		{
			Row.b1100 = Row.b1110 + Row.b1120 + Row.b1130 + Row.b1140 + Row.b1150 + Row.b1160 + Row.b1170 + Row.b1180 + Row.b1190;
			Row.b1200 = Row.b1210 + Row.b1220 + Row.b1230 + Row.b1240 + Row.b1250 + Row.b1260;
			Row.b1600 = Row.b1100 + Row.b1200;
			// b1320 is the one component subtracted from this total; the other five are added.
			Row.b1300 = Row.b1310 + Row.b1340 + Row.b1350 + Row.b1360 + Row.b1370 - Row.b1320;
			Row.b1400 = Row.b1410 + Row.b1420 + Row.b1430 + Row.b1450;
			Row.b1500 = Row.b1510 + Row.b1520 + Row.b1530 + Row.b1540 + Row.b1550;
			Row.b1700 = Row.b1300 + Row.b1400 + Row.b1500;
			Row.b2100 = Row.b2110 - Row.b2120;
			Row.b2200 = Row.b2100 - Row.b2210 - Row.b2220;
			Row.b2300 = Row.b2200 + Row.b2310 + Row.b2320 - Row.b2330 + Row.b2340 - Row.b2350;
			Row.b2400 = Row.b2300 - Row.b2410 + Row.b2430 + Row.b2450 - Row.b2460;
			// Update sets b2510 and b2520 to 0, so for converted rows b2500 equals b2400.
			Row.b2500 = Row.b2400 + Row.b2510 + Row.b2520;

			return Row;
		}

		/// <summary>
		/// Перенос значений полей из старого в новый анализ.
		/// </summary>
		/// <param name="oldRow"></param>
		/// <returns></returns>
		public Dictionary<string,double> GetOldBalancesDictionary(FinanalizDataDS.FinanalizDataRow oldRow)
		{
			// Each old field is added once under its own name; Dictionary.Add throws on a repeated
			// key. The map includes old fields such as b211 to b217 or r120 that the conversion in
			// Update does not read.
			Dictionary<string, double> res = new Dictionary<string, double>();

			res.Add("b110", oldRow.b110);
			res.Add("b120", oldRow.b120);
			res.Add("b130", oldRow.b130);
			res.Add("b135", oldRow.b135);
			res.Add("b140", oldRow.b140);
			res.Add("b145", oldRow.b145);
			res.Add("b150", oldRow.b150);
			res.Add("b190", oldRow.b190);
			res.Add("b210", oldRow.b210);
			res.Add("b211", oldRow.b211);
			res.Add("b212", oldRow.b212);
			res.Add("b213", oldRow.b213);
			res.Add("b214", oldRow.b214);
			res.Add("b215", oldRow.b215);
			res.Add("b216", oldRow.b216);
			res.Add("b217", oldRow.b217);
			res.Add("b220", oldRow.b220);
			res.Add("b230", oldRow.b230);
			res.Add("b231", oldRow.b231);
			res.Add("b240", oldRow.b240);
			res.Add("b241", oldRow.b241);
			res.Add("b250", oldRow.b250);
			res.Add("b260", oldRow.b260);
			res.Add("b270", oldRow.b270);
			res.Add("b290", oldRow.b290);
			res.Add("b300", oldRow.b300);
			res.Add("b410", oldRow.b410);
			res.Add("b411", oldRow.b411);
			res.Add("b420", oldRow.b420);
			res.Add("b430", oldRow.b430);
			res.Add("b431", oldRow.b431);
			res.Add("b432", oldRow.b432);
			res.Add("b470", oldRow.b470);
			res.Add("b490", oldRow.b490);
			res.Add("b510", oldRow.b510);
			res.Add("b515", oldRow.b515);
			res.Add("b520", oldRow.b520);
			res.Add("b590", oldRow.b590);
			res.Add("b610", oldRow.b610);
			res.Add("b620", oldRow.b620);
			res.Add("b621", oldRow.b621);
			res.Add("b622", oldRow.b622);
			res.Add("b623", oldRow.b623);
			res.Add("b624", oldRow.b624);
			res.Add("b625", oldRow.b625);
			res.Add("b630", oldRow.b630);
			res.Add("b640", oldRow.b640);
			res.Add("b650", oldRow.b650);
			res.Add("b660", oldRow.b660);
			res.Add("b690", oldRow.b690);
			res.Add("b700", oldRow.b700);
			res.Add("b940", oldRow.b940);
			res.Add("b960", oldRow.b960);
			res.Add("r010", oldRow.r010);
			res.Add("r020", oldRow.r020);
			res.Add("r029", oldRow.r029);
			res.Add("r030", oldRow.r030);
			res.Add("r040", oldRow.r040);
			res.Add("r050", oldRow.r050);
			res.Add("r060", oldRow.r060);
			res.Add("r070", oldRow.r070);
			res.Add("r080", oldRow.r080);
			res.Add("r090", oldRow.r090);
			res.Add("r100", oldRow.r100);
			res.Add("r120", oldRow.r120);
			res.Add("r130", oldRow.r130);
			res.Add("r140", oldRow.r140);
			res.Add("r141", oldRow.r141);
			res.Add("r142", oldRow.r142);
			res.Add("r150", oldRow.r150);
			res.Add("r190", oldRow.r190);
			res.Add("r200", oldRow.r200);
			res.Add("lease", oldRow.lease);
			res.Add("cr90", oldRow.cr90);

			return res;
		}

		public void SaveArcihveBalances(List<ArchiveAnalyse> archAnalyses)
		{
		}
	}
}
