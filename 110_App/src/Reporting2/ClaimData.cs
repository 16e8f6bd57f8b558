/*
 * Carries report parameters as public fields. ClaimDetailSection reads only StartDate and
 * ProcedureTypeId. The constructor sets Text4 to an empty string, and the other string fields
 * start as null.
 */
using System;
using System.Runtime.InteropServices;
using CreditorRegistry;

namespace Reporting2;

[ComVisible(true)]
public class ClaimData
{
	public DateTime StartDate;

	public DateTime ReferenceDate;

	public DateTime DueDate;

	public DateTime LastDate;

	public CreditorRegistryDataSet Registry;

	public bool Option1;

	public bool Option2;

	public Guid ProcedureTypeId;

	public bool Option3;

	public bool Option4;

	public bool IsActive;

	public string Text1;

	public string Text2;

	public string Text3;

	public string Text4;

	public ClaimData()
	{
		Text4 = string.Empty;
	}
}
