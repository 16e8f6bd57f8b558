/*
 * Builds the pledge-holder list for one record from its JSON and database row. A name in the
 * mortgagee object yields one entry directly; otherwise a lookup by claim id and item_id fills the
 * list, which may stay empty.
 */
using System;
using System.Collections.Generic;
using System.Dynamic;
using System.Windows.Forms;
using System.Net.Mail;
using System.Activities;
using Npgsql;
using System.Data.SqlClient;
using System.Collections;
using System.Xml.Serialization;
using System.Security.Cryptography;

using System.Runtime.ExceptionServices;
using log4net;
using log4net.Repository.Hierarchy;
using log4net.Appender;
using log4net.Core;
using log4net.Layout;
using sys=Microsoft.VisualBasic.Interaction;
using System.Runtime.Remoting.Messaging;
using System.Dynamic;

using valvinia.mod.alravio.bind_ama;

namespace valvinia.mod.alravio.bind_gartaro
{
	public partial class Tested_over_gartaro_db: MarshalByRefObject, valvinia.mod.alravio.bind_ama.IМетоды, IDisposable, IМетоды_работы_с_фотографиями
	{
		private  List<valvinia.mod.alravio.debtor.КМ.ОЗалогодержателе> собрать_залогодержателей(IDictionary<string,object> json, dynamic row)
		{
			var l=new List<valvinia.mod.alravio.debtor.КМ.ОЗалогодержателе>();
			string имя=null, инн=null, gartaroId=null;
			var pledgeHolderObj = GetJsonObject(json, "mortgagee", "Mortgagee");
			if (pledgeHolderObj!=null)
			{
				 имя=GetJsonString(pledgeHolderObj, "name", "Name", "наименование");
				 инн=GetJsonString(pledgeHolderObj, "inn", "INN", "ИНН");
				 gartaroId=GetJsonString(pledgeHolderObj, "claimId", "claim_id", "ClaimId");
			}
			// The id falls back to top-level JSON keys, then to row columns, only while it is
			// still null or empty.
			if (string.IsNullOrEmpty(gartaroId))
				gartaroId = GetJsonString(json, "mortgageeId", "mortgagee_id", "MortgageeId", "claimId", "claim_id");
			if (string.IsNullOrEmpty(gartaroId))
				gartaroId = Convert.ToString(GetRowValue(row, "claim_id", "mortgagee_id", "mortgageeId"));
			// A named holder returns here and skips the lookup even when an id exists; a missing
			// id becomes an empty string.
			if (!string.IsNullOrEmpty(имя))
			{
				l.Add(new valvinia.mod.alravio.debtor.КМ.ОЗалогодержателе() { ama_id = gartaroId ?? "", ИНН = инн, наименование = имя });
				return l;
			}
			// The lookup runs if an id was found or item_deposit is true; otherwise the list
			// returns empty.
			if (!string.IsNullOrEmpty(gartaroId) || IsTrue(GetRowValue(row, "item_deposit")))
			{
				foreach (var z in this.найти_залогодержателей_в_ртк(gartaroId, Convert.ToString(GetRowValue(row, "item_id"))))
					AddPledgeHolder(l, z);
			}
			return l;
		}
	}
}
