using System;
using System.Data;
using System.Security.Cryptography;
using System.Text;
using GARTARO.Data.CS.Subsidiary.DAO;
using GARTARO.Data.CS.Subsidiary.Datasets;
using GARTARO.Data.CS.Subsidiary.Models;
using GARTARO.PersonalProperty.Core;
using AMA.Proc.CS.SO.Datasets;
using AMA.UIBase.Cross.Forms;
using PersonProvider = AMA.UIBase.Implementation.PersonProvider;

namespace GARTARO.Data.CS.Subsidiary.BO
{
	/// <summary>
	/// Класс доступа к данным о КДЛ набора данных Mimelio.
	/// </summary>
	public class MimelioControlPersonBO
	{
		private readonly IDbConnection _dbConnection;
		
		private readonly ControlPersonMimelioDAO _controlPersonDao;
		
		private readonly DataExchangeDAO _dataExchangeDao;

		private readonly DataExchangeMimelioDAO _dataExchangeMimelioDao;
		
		public MimelioControlPersonBO(IDbConnection conn)
		{
			_dbConnection = conn;
			_controlPersonDao = new ControlPersonMimelioDAO(_dbConnection);
			_dataExchangeDao = new DataExchangeDAO(_dbConnection);
			_dataExchangeMimelioDao = new DataExchangeMimelioDAO(_dbConnection);
		}
		
		/// <summary>
		/// Получение данных о последнем сборе данных о ИНН и ОГРН должника на пробили
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры</param>
		/// <returns>Данные о последнем сборе данных о ИНН и ОГРН должника на пробили</returns>
		public ControlPersonTaskDataDB GetMimelioControlPersonSavedTaskData(Guid manprocId)
		{
			ControlPersonTaskDataDB taskData = null;
			taskData = _dataExchangeDao.GetMimelioControlPersonSavedTaskData(manprocId);
			
			// A row whose fields are all empty is reported as null, the same as no row, so callers
			// need only a single null check.
			if (string.IsNullOrEmpty(taskData.InnOgrnHash)
			    && !taskData.LoadDate.HasValue
			    && !taskData.TaskId.HasValue) return null;

			return taskData;
		}
		
		/// <summary>
		/// Получение данных о сборе данных с набора Mimelio
		/// </summary>
		/// <returns>Данные о должнике, сохраненные в наборе Mimelio</returns>
		public MimelioDebtorData GetMimelioDebtorData(Guid manprocId)
		{
			MimelioDebtorData debtorData = null;
			debtorData = _dataExchangeMimelioDao.GetMimelioDebtorData(manprocId);

			// Data is usable when either INN or OGRN is present; only when both are empty is it
			// treated as absent.
			if (!string.IsNullOrEmpty(debtorData.Inn) || !string.IsNullOrEmpty(debtorData.Ogrn)) return debtorData;

			return null;
		}
		
		/// <summary>
		/// Получение свежести данных о должнике
		/// </summary>
		/// <param name="lastHash">Хэш-код данных о должнике</param>
		/// <param name="debtorData">Данные о должнике на текущий момент</param>
		public bool IsCurrentDebtorDataActual(string lastHash, MimelioDebtorData debtorData)
		{
			return IsCurrentDebtorDataActual(lastHash, debtorData.Inn, debtorData.Ogrn);
		}
		
		/// <summary>
		/// Получение свежести данных о должнике
		/// </summary>
		/// <param name="lastHash">Хэш-код данных о должнике</param>
		/// <param name="currentInn">ИНН должника на текущий момент</param>
		/// <param name="currentOgrn">ОГРН должника на текущий момент</param>
		/// <returns>Свежие ли данные о должнике</returns>
		public bool IsCurrentDebtorDataActual(string lastHash, string currentInn, string currentOgrn)
		{
			// Data is fresh only if INN and OGRN hash to the stored value. A null or empty
			// lastHash never matches, since an MD5 hex string is always 32 characters.
			string currnetHash = GetMd5Hash(currentInn, currentOgrn);
			bool isActualDebtorData = currnetHash.Equals(lastHash);
			return isActualDebtorData;
		}
		
		/// <summary>
		/// Сохранение данных о последнем сборы данных о должнике на пробили
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры</param>
		/// <param name="taskId">Идентификатор задания на пробили</param>
		/// <param name="inn">ИНН должника</param>
		/// <param name="ogrn">ОГРН должника</param>
		public void SaveMimelioControlPersonSavedTaskData(Guid manprocId, uint taskId, string inn, string ogrn)
		{
			var debtorDataHash = GetMd5Hash(inn, ogrn);
			
			_dataExchangeDao.UpdateMimelioControlPersonInformation(taskId, debtorDataHash, manprocId);
		}
		
		/// <summary>
		/// Сохранение данных о последнем сборы данных о должнике на пробили
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры</param>
		/// <param name="taskId">Идентификатор задания на пробили</param>
		/// <param name="inn">ИНН должника</param>
		/// <param name="ogrn">ОГРН должника</param>
		/// <param name="loadDate">Текущее время</param>
		public void SaveMimelioControlPersonSavedTaskData(Guid manprocId, uint taskId, string inn, string ogrn, DateTime loadDate)
		{
			var debtorDataHash = GetMd5Hash(inn, ogrn);
			
			_dataExchangeDao.UpdateMimelioControlPersonInformation(taskId, debtorDataHash, manprocId, loadDate);
		}
		
		/// <summary>
		/// Сохранение времени загрузки КДЛ и переопределния хэш-сюммы
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры</param>
		/// <param name="inn">ИНН должника</param>
		/// <param name="ogrn">ОГРН должника</param>
		/// <param name="loadDate">Текущее время</param>
		public void SaveMimelioControlPersonLoadDateIfFail(Guid manprocId, string inn, string ogrn, DateTime loadDate)
		{
			// Storing the current hash even on failure marks these INN/OGRN as attempted.
			// IsCurrentDebtorDataActual then reports them as current until they change.
			var debtorDataHash = GetMd5Hash(inn, ogrn);
			
			_dataExchangeDao.UpdateMimelioControlPersonLoadDateIfFail(debtorDataHash, manprocId, loadDate);
		}
		
		/// <summary>
		/// Получение данных из набора Mimelio о процедурах для передачи через web-сервис
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры</param>
		/// <returns>Данные из набора Mimelio о процедурах для передачи через web-сервис</returns>
		public ControlPersonDocumentProcedureData GetMimelioDocumentProcedureData(Guid manprocId)
		{			
			return _controlPersonDao.GetControlPersonDataForWebService(manprocId);
		}
		
		/// <summary>
		/// Удаление данных о последней выгрузке информации о КДЛ
		/// </summary>
		/// <param name="manprocId">Идентификатор процедуры</param>
		public void DeleteMimelioSavedTaskData(Guid manprocId)
		{
			_dataExchangeDao.DeleteMimelioTaskData(manprocId);
		}
		
		/// <summary>
		/// Получение хэш-суммы на основании ИНН и ОГРН
		/// </summary>
		/// <param name="Inn">ИНН должника</param>
		/// <param name="Ogrn">ОГРН должника</param>
		/// <returns>MD5-хэш</returns>
		private string GetMd5Hash(string Inn, string Ogrn)
		{
			MD5 md5 = MD5.Create();

			StringBuilder hashBuilder = new StringBuilder();
			// The separator keeps distinct pairs apart, e.g. ("12","3") gives "12_3" and
			// ("1","23") gives "1_23". Null inputs format as empty, so (null, x) and ("", x) hash
			// alike.
			string hashSourceString = string.Format("{0}_{1}", Inn, Ogrn);

			byte[] data = md5.ComputeHash(Encoding.UTF8.GetBytes(hashSourceString));

			// Produces 32 lowercase hex characters. Equality checks with stored hashes are
			// case-sensitive, so the format must not change.
			foreach (byte t in data)
				hashBuilder.Append(t.ToString("x2").ToLower());

			return hashBuilder.ToString();
		}	
	}
}
