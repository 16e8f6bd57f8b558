/*
 * Unit of work whose flush step inserts the bridge's current contact dataset through
 * AddressRepository, using the transaction that the base class opened.
 */
using System.Data;
using System.Data.SqlClient;
using App.Dialogs;
using App.Commit;
using DataAccess;



namespace App.Adapters
{
	internal class DocumentUnitOfWork : UnitOfWork
	{
		protected DocumentBridge bridge;

		public DocumentUnitOfWork(DocumentBridge aa, IDbConnection ab) : base( ab )
		{
			this.bridge = aa;
		}

		protected override void Flush()
		{
			 AddressRepository.InsertAddresses( this.bridge.Dataset, transaction ); 
		}
	}
}
