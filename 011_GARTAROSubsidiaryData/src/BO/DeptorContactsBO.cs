/*
 * Records a link between the debtor of one procedure and a contact, adding it at most once.
 */
using System;
using GARTARO.Subsidiary.Data.DAO;

namespace GARTARO.Subsidiary.Data.BO
{
	/// <summary>
	/// Бизнес-объект для работы с bDeptorContacts
	/// </summary>
	public class DeptorContactsBO
	{
		private readonly Guid _manprocId;
		private readonly DeptorContactsDAO _deptorContactsDAO;
		private readonly DeptorDAO _deptorDAO;

		public DeptorContactsBO(System.Data.IDbConnection conn, Guid manprocId)
		{
			_manprocId = manprocId;
			_deptorContactsDAO = new DeptorContactsDAO(conn);
			_deptorDAO = new DeptorDAO(conn);
		}

		/// <summary>
		/// Добавить
		/// </summary>
		/// <param name="contactId"></param>
		public void AddDeptorContacts(Guid? contactId)
		{
		  // Nothing is written when the procedure has no debtor (Guid.Empty) or contactId is null.
		  // An existing pair is detected by its count, so repeated calls add no duplicate.
		  Guid deptorId = _deptorDAO.GetDeptorId(_manprocId);
		  if (deptorId != Guid.Empty && contactId.HasValue)
		  {
		    Guid contactIdValue = contactId.Value;
		    if (_deptorContactsDAO.GetDeptorContactsCount(deptorId, contactIdValue) == 0)
		    {
		      _deptorContactsDAO.AddDeptorContacts(deptorId, contactIdValue);
		    }
		  }
		}
	}
}
