/*
 * Declares the builders of text and XML for creditor meeting documents: representative and
 * participant counts, participant claim sums, XML for representatives, workers and absentee
 * meetings, and several agenda and question lists. Calls are keyed by procedure, manager, debtor
 * and meeting ids.
 */
using System;
using OBVEVO.Data.BO;

namespace GARTARO.Data.CS.CreditorMeeting.Interface
{
    public interface IAssemblyDocService
    {
        /// <summary>
        /// Counts come back as String, while GetAssemblyParticipantSum returns a decimal.
        /// </summary>
        String GetAssemblyRepresentativeCount(Guid manProcID, Guid managerId, Guid procedureID,
            Guid debtorId);

        String GetAssemblyParticipantListCount(Guid manProcID, Guid managerId, Guid procedureID, 
            Guid debtorId, bool newReportAU = false);

        decimal GetAssemblyParticipantSum(Guid manProcID, bool isTotalSummForNAndRD = false, bool isNewReportAU = false);

        /// <summary>
        /// The bool parameter here and in the next three picks the meeting or protocol variant of
        /// the XML.
        /// </summary>
        String GenerateRepresentativeXmlDocument(Guid assemblyID, bool forAssembly);

        String GenerateRepresentativeCommCreditorsXmlDocument(Guid assemblyID, bool isProtocol);

        String GenerateRepresentativeWorkerXmlDocument(Guid assemblyID, bool isProtocol);

        String GenerateDataAbsenteeAssemblyXmlDocument(Guid assemblyID, bool isProtocol);

        String GetQuestionList(Guid manProcID, Guid assemblyID);

        String GetAgendaPoints(Guid manProcID, Guid deptorID, Guid managerID, Guid procedureID, Guid assemblyID);

        String GetAgendaPointsAdditional(Guid manProcID, Guid managerID, Guid assemblyID);
        
        String GetWorkerAgendaPointsAdditional(Guid manProcID, Guid managerID, Guid assemblyID);
        
        String GetAgendaPointsNew(Guid manProcID, Guid assemblyID);

        String GetAgendaAbsenteePoints(Guid manProcID, Guid managerID, Guid assemblyID);
        
        String GetAgendaWorkerPoints(Guid manProcID, Guid assemblyID);

        /// <summary>
        /// printNumber defaults to -1 when a caller leaves it out.
        /// </summary>
        String GetXMLAgenda(Guid assemblyID, int printNumber = -1);

        String GetAgendaSimple(Guid manProcID, Guid assemblyID, bool isProtocol);

        String GetAgendaList(Guid manProcID, Guid assemblyID, bool isProtocol = false);

        String GetAssemblyAgendaSummary(Guid manProcID, AssemblyType assemblyType);

        String GetAgendaIsOver(Guid manProcId, Guid managerId);
    }
}
