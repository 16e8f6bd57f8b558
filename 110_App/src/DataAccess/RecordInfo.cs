/*
 * A mutable holder for a record's name, description, optional deadline, owner and closed flag; no
 * setter checks its value.
 */
using System;
using System.Runtime.InteropServices;

namespace DataAccess;

[ComVisible(true)]
public class RecordInfo
{
	private string name;

	private string description;

	/// <summary>
	/// Null when no deadline has been assigned, which is the state of a new instance.
	/// </summary>
	private DateTime? deadline;

	private string owner;

	private bool isClosed;

	public string Name
	{
		get
		{
			return name;
		}
		set
		{
			name = value;
		}
	}

	public string Description
	{
		get
		{
			return description;
		}
		set
		{
			description = value;
		}
	}

	public DateTime? Deadline
	{
		get
		{
			return deadline;
		}
		set
		{
			deadline = value;
		}
	}

	public string Owner
	{
		get
		{
			return owner;
		}
		set
		{
			owner = value;
		}
	}

	public bool IsClosed
	{
		get
		{
			return isClosed;
		}
		set
		{
			isClosed = value;
		}
	}
}
