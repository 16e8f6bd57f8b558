using System;
using OBVEVO.Data.BO;

namespace OBVEVO.Model.Assembly.Interfaces
{
	/// <summary>
	/// Builds meeting documents and agendas as strings, and gives participant counts and claim
	/// sums.
	/// </summary>
	public interface IAssemblyDocService
	{
		/// <summary>
		/// Counts are returned as strings, not numbers.
		/// </summary>
		string GetAssemblyRepresentativeCount(Guid manProcID, Guid managerId, Guid procedureID, Guid debtorId);

		string GetAssemblyParticipantListCount(Guid manProcID, Guid managerId, Guid procedureID, Guid debtorId);

		/// <summary>
		///   Сумма всех требований в манагере
		/// </summary>
		/// <param name="manProcID">ID манагера</param>
		/// <param name="isTotalSummForNAndRD">Для недействительных и отсутствующих</param>
		decimal GetAssemblyParticipantSum(Guid manProcID, bool isTotalSummForNAndRD = false);

		/// <summary>
		///   Для формирования полного списка представителей.
		/// </summary>
		/// <param name="assemblyID">ID собрания</param>
		string GenerateRepresentativeXmlDocument(Guid assemblyID, bool forAssembly);

		/// <param name="assemblyID">ID собрания</param>
		string GenerateRepresentativeCommCreditorsXmlDocument(Guid assemblyID, bool isProtocol);

		/// <param name="assemblyID">ID собрания</param>
		string GenerateRepresentativeWorkerXmlDocument(Guid assemblyID, bool isProtocol);

		/// <summary>
		///   Для генерирования данных документа с письменным мнением кредиторов.
		/// </summary>
		/// <param name="assemblyID">ID собрания</param>
		string GenerateDataAbsenteeAssemblyXmlDocument(Guid assemblyID, bool isProtocol);

		/// <summary>
		/// Questions of one meeting within the given manager.
		/// </summary>
		string GetQuestionList(Guid manProcID, Guid assemblyID);

		///<summary>
		///  Для формирования списка вопросов повестки на основной части собрания.
		///</summary>
		string GetAgendaPoints(Guid manProcID, Guid deptorID, Guid managerID, Guid procedureID, Guid assemblyID);

		/// <summary>
		///   Для формирования списка вопросов повестки на возобновленной части собрания.
		/// </summary>
		string GetAgendaPointsAdditional(Guid manProcID, Guid managerID, Guid assemblyID);

		/// <summary>
		///   Для формирования списка вопросов повестки для работников должника.
		/// </summary>
		string GetWorkerAgendaPointsAdditional(Guid manProcID, Guid managerID, Guid assemblyID);

		/// <summary>
		///   Для формирования списка вопросов повестки для протокола собрания.
		/// </summary>
		string GetAgendaPointsNew(Guid manProcID, Guid assemblyID);

		/// <summary>
		///   Используется для формирования списка вопросов повестки для протокола письменного опроса.
		/// </summary>
		string GetAgendaAbsenteePoints(Guid manProcID, Guid managerID, Guid assemblyID);

		/// <summary>
		///   Используется для формирования списка вопросов повестки для протокола письменного опроса.
		/// </summary>
		string GetAgendaWorkerPoints(Guid manProcID, Guid assemblyID);

		/// <param name="printNumber">Номер выводимого документа</param>
		string GetXMLAgenda(Guid assemblyID, int printNumber = -1);

		/// <summary>
		///  Блок вопросов: Краткая информация по блоку вопросов.
		/// </summary>
		string GetAgendaSimple(Guid manProcID, Guid assemblyID, bool isProtocol);

		/// <summary>
		///  Блок вопросов: Простая информация по блоку вопросов.
		/// </summary>
		string GetAgendaList(Guid manProcID, Guid assemblyID, bool isProtocol = false);

		/// <summary>
		/// Summary depends on the meeting type as well as the manager.
		/// </summary>
		string GetAssemblyAgendaSummary(Guid manProcID, AssemblyType assemblyType);

		string GetAgendaIsOver(Guid manProcId, Guid managerId);
	}
}
