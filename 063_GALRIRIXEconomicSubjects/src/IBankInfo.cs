/*
 * A bank's BIK, KS and RKC, each a readable and writable string.
 */
using System;

namespace GALRIRIX.Economic.Subjects
{
	public interface IBankInfo 
	{
		String BIK 
		{
			get;set;
		}

		String KS 
		{
			get;set;
		}

		String RKC 
		{
			get;set;
		}

	}
}
