/*
 * Report text contract in which most members return strings for Guid ids, with overloads for two,
 * three or five ids and optional full switches. CalculateTotal returns a decimal per procedure.
 */
using System;
using AppointmentSync;

namespace App.Shared
{
	public interface IReportBuilder
	{
		/// <summary>
		/// Both Build overloads take the same four ids. A call that omits full binds here, because
		/// C# prefers the candidate that needs no default filled in.
		/// </summary>
		string Build(Guid procedureId, Guid debtorId, Guid managerId, Guid reportId);
		string Build(Guid procedureId, Guid debtorId, Guid managerId, Guid reportId, bool full = false);
		decimal CalculateTotal(Guid procedureId, bool includeCurrent = false, bool includePaid = false);
		string Describe(Guid id, bool full);
		string DescribeShort(Guid id, bool full);
		string Summarize(Guid id, bool full);
		string SummarizeShort(Guid id, bool full);
		string Compose(Guid firstId, Guid secondId);
		string Compose(Guid firstId, Guid secondId, Guid thirdId, Guid fourthId, Guid fifthId);
		string Compose(Guid firstId, Guid secondId, Guid thirdId);
		string Assemble(Guid firstId, Guid secondId, Guid thirdId);
		string Assemble(Guid firstId, Guid secondId);
		string Render(Guid firstId, Guid secondId, Guid thirdId);
		string Render(Guid firstId, Guid secondId);
		string Format(Guid id, int index = -1);
		string Format(Guid firstId, Guid secondId, bool full);
		string FormatShort(Guid firstId, Guid secondId, bool full = false);
		string Format(Guid id, ProcedureStage stage);
		string Preview(Guid firstId, Guid secondId);
	}
}
