/*
 * Holds the values the registry header reads, each exposed as a pair of getter and setter methods.
 * The constructor loads the procedure for the given identifier and takes the manager procedure id,
 * expiry date and manager name from it. It builds the record collection from that identifier, the
 * registration date and the case id. A non-empty case id also loads a display address into
 * OldHolderName.
 */
using System;
using System.Runtime.InteropServices;
using AmaCore;
using DataAccess;
using DataSync;
using Reporting;

namespace Reporting2;

[ComVisible(true)]
public class ClaimCard
{
	private Guid _id;

	private DateTime _registrationDate;

	private DateTime _closeDate;

	private string _managerName;

	private bool _isOldHolder;

	private string _procedureType;

	private RecordCollection _claim;

	private Guid _caseId;

	private string _oldHolderName;

	public Guid Id()
	{
		return _id;
	}

	public void Id(Guid value)
	{
		_id = value;
	}

	public DateTime RegistrationDate()
	{
		return _registrationDate;
	}

	public void RegistrationDate(DateTime value)
	{
		_registrationDate = value;
	}

	public DateTime CloseDate()
	{
		return _closeDate;
	}

	public void CloseDate(DateTime value)
	{
		_closeDate = value;
	}

	public string ManagerName()
	{
		return _managerName;
	}

	public void ManagerName(string value)
	{
		_managerName = value;
	}

	public bool IsOldHolder()
	{
		return _isOldHolder;
	}

	public void IsOldHolder(bool value)
	{
		_isOldHolder = value;
	}

	public string ProcedureType()
	{
		return _procedureType;
	}

	public void ProcedureType(string value)
	{
		_procedureType = value;
	}

	public RecordCollection Claim()
	{
		return _claim;
	}

	public void Claim(RecordCollection value)
	{
		_claim = value;
	}

	public string OldHolderName()
	{
		return _oldHolderName;
	}

	public void OldHolderName(string value)
	{
		_oldHolderName = value;
	}

	/// <summary>
	/// Guid.Empty means no case id; it is also the value of the constructor's default argument.
	/// </summary>
	public bool HasCaseId()
	{
		return _caseId != Guid.Empty;
	}

	public ClaimCard(Guid aa, DateTime ab, bool ac, string ad, Guid ae = default(Guid))
	{
		// OldHolderName starts empty, so it stays empty when no case id is given.
		IsOldHolder(false);
		OldHolderName(string.Empty);
		// Only the first procedure loaded for the identifier is used.
		var procedure = ProcedureService.LoadByIdentifier(aa).Procedures[0];
		// Id is the manager procedure id, not the identifier passed in, which only goes to the
		// record collection.
		Id(procedure.ManagerProcedureId);
		RegistrationDate(ab);
		CloseDate(ProcedureService.GetExpiryDate(procedure));
		ProcedureType(ad);
		IsOldHolder(ac);
		ManagerName(TextUtils.FormatPersonName(procedure.LastName, procedure.FirstName, procedure.MiddleName));
		// This must run before the collection is built, because the collection receives _caseId.
		SetCaseId(ae);
		Claim(new RecordCollection(aa, RegistrationDate(), _caseId, null));
	}

	private void SetCaseId(Guid aa)
	{
		_caseId = aa;
		if (HasCaseId())
		{
			OldHolderName(AddressRepository.GetDisplayAddress(_caseId, false, true));
		}
	}
}
