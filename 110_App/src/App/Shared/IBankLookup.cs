/*
 * Bank contract: fetch bank info or check existence by id, attach document codes, and remove
 * entries by key.
 */
using System;
using App.Calendar2;
using OBVEVO.Domain.Bank;

namespace App.Shared
{
	public interface IBankLookup
	{
		BankInfo GetBank(Guid id);
		void Attach(DocumentCode code);
		void Remove(string key);
		bool Exists(Guid id);
	}
}
