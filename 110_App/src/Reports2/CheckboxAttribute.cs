/*
 * Attribute holding one checkbox name, set through the constructor; it is internal to its
 * assembly.
 */
using System;

namespace Reports2;

internal class CheckboxAttribute : Attribute
{
	private string checkboxName;

	public string CheckboxName
	{
		get
		{
			return checkboxName;
		}
		set
		{
			checkboxName = value;
		}
	}

	public CheckboxAttribute(string checkboxName)
	{
		CheckboxName = checkboxName;
	}
}
