/*
 * Four factories, each passing its packet kind and three ConfigHelper values to
 * RequestFactoryBase, and each overriding one method that builds a request object and one that
 * builds an export handler. A factory returns null for whichever of the two it does not provide.
 * The report and debtor factories build request objects from the state cast to RequestContext. The
 * two CSV factories build a CsvExporter over the session's connection, using the session cast to
 * ExportContext.
 */
namespace App.Export
{
    public class ReportRequestFactory : RequestFactoryBase
    {
        public ReportRequestFactory() : base(PacketKind.Report, ConfigHelper.CwL(), ConfigHelper.Cwl(), ConfigHelper.CwM())
        {
        }

        public override PacketResponse CreateReportRequest(RequestSession session, RequestState state)
        {
            // requiredSpouses is false only when the spouse filter is empty and the debtor filter
            // is not; for example, a debtor filter alone gives false, and no filters at all gives
            // true.
            return new PacketRequestDetail((RequestContext)state, session.Connection, false){requiredSpouses = !session.RequestInfo.SpouseFilter.IsEmpty() || session.RequestInfo.DebtorFilter.IsEmpty()};
        }

        public override ExportHandler CreateNullExport(RequestSession session)
        {
            return null;
        }
    }

    public class CsvWriterFactory : RequestFactoryBase
    {
        public CsvWriterFactory() : base(PacketKind.CsvExport, ConfigHelper.cEK(), ConfigHelper.CwK(), ConfigHelper.Cwk())
        {
        }

        public override PacketResponse CreateNullResponse(RequestSession session, RequestState state)
        {
            return null;
        }

        public override ExportHandler CreateCsvExporter(RequestSession session)
        {
            // A direct cast, so a session that is not an ExportContext throws
            // InvalidCastException.
            ExportContext exportContext = (ExportContext)session;

            // Only options still equal to their default value get the standard settings below;
            // options set in any way are passed through unchanged.
            if (exportContext.Options.Equals(default(CsvOptions)))
            {
                exportContext.Options.HasHeader = true;
                exportContext.Options.Format = ConfigHelper.BtY();
                exportContext.Options.QuoteChar = '"';
                exportContext.Options.Separator = ',';
                exportContext.Options.QuoteAllFields = false;
            }

            return new CsvExporter(session.Connection, exportContext.Options);
        }
    }

    public class CsvRecordFactory : RequestFactoryBase
    {
        public CsvRecordFactory() : base(PacketKind.CsvRecord, ConfigHelper.cEk(), ConfigHelper.CwK(), ConfigHelper.Cwk())
        {
        }

        public override PacketResponse CreateNullResponse(RequestSession session, RequestState state)
        {
            return null;
        }

        public override ExportHandler CreateCsvRecord(RequestSession session)
        {
            // Unlike CsvWriterFactory, no defaults are applied here, and a session that is not an
            // ExportContext makes this line throw NullReferenceException.
            return new CsvExporter(session.Connection, (session as ExportContext).Options);
        }
    }

    public class DebtorRequestFactory : RequestFactoryBase
    {
        public DebtorRequestFactory() : base(PacketKind.Debtor, ConfigHelper.cEL(), ConfigHelper.CwK(), ConfigHelper.Cwk())
        {
        }

        public override PacketResponse CreateDebtorRequest(RequestSession session, RequestState state)
        {
            // Same spouse rule as in ReportRequestFactory.
            return new DebtorRequest((RequestContext)state, session.Connection){requiredSpouses = !session.RequestInfo.SpouseFilter.IsEmpty() || session.RequestInfo.DebtorFilter.IsEmpty()};
        }

        public override ExportHandler CreateNullExport(RequestSession session)
        {
            return null;
        }
    }
}
