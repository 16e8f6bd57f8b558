/*
 * Declares contracts spread over several namespaces: a gateway to datamart client calls, ranked
 * entities and their receivers, registry catalogs, report sources with paged queries, an exposure
 * builder for procedure objects and documents, form text accessors and a scan repository. Only
 * signatures appear here, so the behaviour behind each one belongs to whichever class implements
 * it.
 */
using App.Access;
using App.Bridge;
using App.Contracts;
using App.Core2;
using App.DocumentScanning;
using App.Formats;
using App.Import2;
using App.Quarters;
using Bankruptcy.Core;
using OBVEVO.Domain.DocumentScans;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace App.Clients
{
    /// <summary>
    /// Inherits IExposureService and returns datamart client types directly, so callers of this
    /// gateway must reference that client library.
    /// </summary>
    public interface IDatamartGateway : IExposureService
    {
        void Authorize(string p0, string p1, string p2);

        gartaro.datamart.Client.UploadResponce Upload(gartaro.datamart.Client.UploadInfo p0);

        gartaro.datamart.Client.SubLevelResponce SubmitSubLevel(gartaro.datamart.Client.SubLevelInfo p0);

        /// <summary>
        /// MigrateSection returns a string-keyed map of SubLevelBase values for the single string
        /// argument.
        /// </summary>
        System.Collections.Generic.IDictionary<string, gartaro.datamart.Client.SubLevelBase> MigrateSection(string p0);

        byte[] LoadRecord(string p0);

        gartaro.datamart.Client.AnketaNP[] GetIgnoredNames(string p0);

        gartaro.datamart.Client.ProcedureStart[] ReadLastSequence();

        void Register(string p0, string p1, string p2, string p3, string p4, string p5);

        /// <summary>
        /// Both int parameters are nullable and default to null, so GetWorkCalendar() can be called
        /// with no arguments.
        /// </summary>
        gartaro.datamart.Client.Рабочий_календарь[] GetWorkCalendar(System.Nullable<int> p0 = null, System.Nullable<int> p1 = null);

        /// <summary>
        /// With only two string arguments this overload is the one chosen, and the manager and
        /// timestamp stay null.
        /// </summary>
        void Authorize(string p0, string p1, gartaro.datamart.Client.Manager_for_auth p2 = null, System.Nullable<System.DateTime> p3 = null);

        string ScheduleMeeting(gartaro.datamart.Client.MeetingInfo p0);

        void SelectNodes(string p0);
    }
}
namespace App.Search
{
	public interface IRankedEntity : IEntityBase
	{
		[SpecialName]
		int GetRank();

		/// <summary>
		/// Precedes compares this entity with another one, and GetRank exposes an int rank beside
		/// it.
		/// </summary>
		bool Precedes(IRankedEntity p0);
	}
	public interface IEntityReceiver : IChangeNotifier
	{
		[SpecialName]
		void Receive(IRankedEntity p0);
	}
}
namespace App.Formats2
{
	public interface IRegistryCatalog : IItemProvider, IListProvider, IRecordFactory
	{
		[SpecialName]
		IList GetEntries();

		[SpecialName]
		IList GetCodes();

		ITypeProvider Find(ITypeProvider p0);

		void Apply(ReportRow p0);

		void Store(ITypeProvider p0);
	}
}
namespace App.Forms3
{
	public interface IReportable2 : ITypeProvider, INameHolder, IPayloadSource, IItemInfo, IItemVisitor
	{
		[SpecialName]
		string GetReference();

		[SpecialName]
		void SetReference(string p0);
	}
	public interface IReportSource : IItemProvider
	{
		IDetailsProvider FindWorkItem(INode p0);

		[SpecialName]
		IList GetRows();

		/// <summary>
		/// The ref int lets QueryPage pass an int back to the caller as well as the returned list.
		/// </summary>
		IList QueryPage(string p0, int p1, int p2, ref int p3);
	}

}
namespace App.Browser
{
	public interface IExposureBuilder : IObjectLookup
	{
		/// <summary>
		/// Both builder methods take the same procedure type, and BuildObjects returns a List, so
		/// callers can add or remove entries.
		/// </summary>
		List<gartaro.datamart.ОбъектКМ_для_экспозиции> BuildObjects(gartaro.datamart.Процедура_над_должником p0, IList<string> p1);

		gartaro.datamart.Документ_для_экспозиции_на_загрузку BuildDocument(gartaro.datamart.Процедура_над_должником p0, string p1, string p2);
	}
}
namespace App.Views
{
	public interface IFormWorkflow : IConfigReader
	{
		string GetStatus();

		void SetStatus(string p0);

		string Translate(string p0);

		string GetHint();

		string GetCaption();

		string FormatStatus(string p0);
	}
	public interface IFormFields : IBulkSender
	{
		bool IsValid();

		string GetNotes();

		string GetFooterText();

		string GetLabelText();

		string GetHeaderText();

		string GetSubtitle();

		string GetCode();

		void Reset();

		string GetDescription();

		string GetTitle();

		string SendOne(string p0);

		string Annotate(string p0);
	}

}
namespace App.Browsing
{
    public interface IScanRepository : IScanPrinter
    {
        /// <summary>
        /// Добавить документ
        /// </summary>
        DocumentScanList ListScans(DocumentScan documentScan, IWin32Window owner = null);

        /// <summary>
        /// Получить коллекцию документов
        /// </summary>
        DocumentScanList Name();

        /// <summary>
        /// Обновить список документов
        /// </summary>
        void Refresh(IWin32Window owner = null);
    }
}
