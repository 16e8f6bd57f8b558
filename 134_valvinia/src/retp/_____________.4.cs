using System.Web;

using qualavik.std;
using qualavik.rdat;
using qualavik.djson;
using qualavik.ron;
using qualavik.rsks;
using qualavik.rsem;
using qualavik.rpss;
using qualavik.reps;
using Npgsql;
using qualavik.rmsi;
using qualavik.exec;
using qualavik.log;
using qualavik.ksys.plugins;
using qualavik.box.ts;
using qualavik.rui.eva.sss;
using qualavik.rdat.epu;
using qualavik.reps.td;
using System.Diagnostics.Eventing.Reader;
using static qualavik.reps.td.РезультатПрогрузкиЭлементовДерева;
using qualavik.reps.ks.xsrv.gen;
using static qualavik.box.ts.Плагин_Кодус_для_торгов;
using qualavik.box.ts.dbo;
using qualavik.dtbac;
using static qualavik.box.ts.dbac.tbac;
using qualavik.rsec;
using qualavik.rsec.sestex;
using static qualavik.rpss.seps.ПлагинПСС;
using qualavik.box.ts.main;
using qualavik.box.ts.метод.serv;
using qualavik.mvctex;

namespace valvinia.retp
{
	public partial class КМ_для_торгов
	{
		/// <summary>
		/// Accepts a row of any shape and reads only its name member, returning empty text rather
		/// than null.
		/// </summary>
		static string получить_текст_наименования(dynamic itemListRow)
		{
			// Binding happens at runtime, so a null row or a non-string name throws
			// RuntimeBinderException.
			return (string.IsNullOrEmpty(itemListRow.name) ? string.Empty : itemListRow.name);
		}
	}
}
