/*
 * Builds a report value as a triple of full debtor info, full manager info and report details, all
 * reached from the report id passed to the constructor.
 */
namespace App.Import
{
	using System;
	using DataSync;
	using App.Appointments;
	using DataAccess;
	using OBVEVO.Domain.Debtor.DebtorData;
	using OBVEVO.Domain.Manager.ManagerData;

	public class DebtorManagerReport:IValueBox
	{
		private Guid debtorId;
		private Guid managerId;
		private Guid reportId;

		public Guid DebtorId
		{
			get{return debtorId;}
			set{debtorId = value;}
		}

		public Guid ManagerId
		{
			get{return managerId;}
			set{managerId = value;}
		}

		public Guid ReportId
		{
			get{return reportId;}
			set{reportId = value;}
		}

		public DebtorManagerReport(Guid reportId)
		{
			ReportId = reportId;
		}

		public object GetValue()
		{
			// The first row returned for ReportId supplies both ids, B for the debtor and A for
			// the manager; they are set here because LoadDebtor and LoadManager read these
			// properties.
			DebtorId = ProcedureService.LoadByIdentifier(ReportId).A[0].B;
			ManagerId = ProcedureService.LoadByIdentifier(ReportId).A[0].A;

			return new Triple<DebtorFullInfo, ManagerFullInfo, object>(LoadDebtor(), LoadManager(), LoadDetails());
		}

		private ManagerFullInfo LoadManager()
		{
			return DebtorRepository2.C(ManagerId);
		}

		private DebtorFullInfo LoadDebtor()
		{
			return DebtorRepository.GetDebtorFullInfo(DebtorId);
		}

		private object LoadDetails()
		{
			return App.Data4.V.A(ReportId);
		}
	}
}
