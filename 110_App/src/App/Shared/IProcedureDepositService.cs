/*
 * Deposit contract over an IDbConnection: it reads deposit info per procedure, displays or
 * processes sets of ids with progress and silent switches, prompts for a value, asks for
 * confirmation and reports exceptions.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using OBVEVO.Domain.ManagerProcedure;

namespace App.Shared
{
	public interface IProcedureDepositService
	{
		IDbConnection Connection { get; }
		InfoAboutDeposit GetDepositInfo(Guid procedureId, IWin32Window owner);
		void Display(IEnumerable<Guid> ids, IWin32Window owner);
		string PromptForDeposit(IWin32Window owner, string title, string value);
		bool Confirm(string message, IWin32Window owner);
		void Process(IEnumerable<Guid> ids, IWin32Window owner, string title, bool showProgress, bool silent);
		void ReportError(string message, Exception exception, IWin32Window owner);
	}
}
