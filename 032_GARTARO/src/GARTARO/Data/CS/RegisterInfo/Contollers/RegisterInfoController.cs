/*
 * Serves the register list screen: it opens the screen's dialog, builds one page of mass
 * registrations plus the procedure list for it, and passes add, update and delete calls to
 * MassiveRegisterBO. Reads branch on the type of the shared DB.g_Connection. With an OleDb
 * connection the full set is loaded, then filtered and paged in memory. With an Npgsql connection
 * paging and filtering are requested from MassiveRegisterBO, and any other connection type raises
 * an exception. Every read returns a RegisterInfoModel holding the current page, all procedures
 * and the full matching set.
 */
using GARTARO.Data.CS.RegisterInfo.BO;
using GARTARO.Data.CS.RegisterInfo.Forms;
using GARTARO.Data.CS.RegisterInfo.Models;
using OBVEVO.Data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace GARTARO.Data.CS.RegisterInfo.Contollers
{
    /// <summary>
    /// Static-only and stateless, so every call goes to MassiveRegisterBO afresh.
    /// </summary>
    public class RegisterInfoController
    {
        public static void OpenForm(IMailInBridge bridge, Guid userId, IWin32Window owner = null)
        {
            FormRegisterInfo form = new FormRegisterInfo(bridge, userId);
            // Modal, so this call blocks until the register form is closed.
            form.ShowDialog(owner);
        }
        /// <summary>
        /// Builds a new entry that is not yet saved. The document name becomes Appointment, the
        /// mail id becomes ItemId, and the debtor and short procedure name come from the procedure
        /// looked up by manProcId. Id is a fresh Guid and Date is the local time of the call, so
        /// two calls give two distinct entries.
        /// </summary>
        public static MassiveRegisterModel ConvertMailInRowIntoMassiveRegister(OBVEVO.Data.MailDS.MailInRow mailInRow, Guid manProcId)
        {
            ProcedureModel procedure = MassiveRegisterBO.GetProcedureById(manProcId);
            return new MassiveRegisterModel
            {
                Id = Guid.NewGuid(),  
                Appointment = mailInRow.document_name, 
                Date = DateTime.Now,  
                DebtorName = procedure.DebtorName,  
                ProcedureName = procedure.ShortName,  
                ItemId = mailInRow.mail_id, 
                ManProcID = manProcId 
            };
        }
        public static RegisterInfoModel GetAllRegisteres(int pageIndex, int rowLimit = 10)
        {
            RegisterInfoModel model;
            if (Common.IsOleDbConnection(DB.g_Connection))
            {
                // Offset of the first row on a zero-based page. For example, pageIndex 2 with
                // rowLimit 10 skips 20 rows and returns rows 21 to 30.
                int skipOffSet = pageIndex * rowLimit;
                // Sorted newest first before paging, so each page slices the same order; the whole
                // sorted list is also kept as AllMassiveRegisters.
                List<MassiveRegisterModel> allRegisters = MassiveRegisterBO.GetAllRegistrations()
                    .OrderByDescending(register => register.Date)
                    .ToList();
                List<MassiveRegisterModel> currentRegisters = allRegisters
                    .Skip(skipOffSet)
                    .Take(rowLimit)
                    .ToList();
                List<ProcedureModel> allProcedures = MassiveRegisterBO.GetAllProcedures();
                model = new RegisterInfoModel
                {
                    CurrentRegisters = currentRegisters,
                    Procedures = allProcedures,
                    AllMassiveRegisters = allRegisters
                };
            }
            else if (Common.IsNpgsqlConnection(DB.g_Connection))
            {
                // Here MassiveRegisterBO returns the page itself, and the complete list is loaded
                // by a separate call for AllMassiveRegisters.
                List<MassiveRegisterModel> currentRegisters = MassiveRegisterBO.GetRegistrationsByPagePG(pageIndex, 10);
                List<MassiveRegisterModel> allRegisters = MassiveRegisterBO.GetAllRegistrations();
                List<ProcedureModel> allProcedures = MassiveRegisterBO.GetAllProcedures();
                model = new RegisterInfoModel
                {
                    CurrentRegisters = currentRegisters,
                    Procedures = allProcedures,
                    AllMassiveRegisters = allRegisters
                };
            }
            else
            {
                // Any connection that is neither OleDb nor Npgsql is rejected here.
                throw new Exception("Неподходящий тип БД");
            }
            return model;
        }
        public static RegisterInfoModel GetAllRegisteresByFilters(int pageIndex, string procedureFilter, string appointmentFilter, int rowLimit = 10)
        {
            RegisterInfoModel model;
            if (Common.IsOleDbConnection(DB.g_Connection))
            {
                int skipOffSet = pageIndex * rowLimit;
                List<MassiveRegisterModel> allRegisters = new List<MassiveRegisterModel>();
                List<MassiveRegisterModel> allRegistersDB = MassiveRegisterBO.GetAllRegistrations();
                // The procedure filter matches either the procedure short name or the debtor name,
                // ignoring case. The appointment filter is a case-sensitive substring match, and
                // when both filters are given an entry must pass both.
                if (!string.IsNullOrEmpty(procedureFilter) && !string.IsNullOrEmpty(appointmentFilter))
                {
                    allRegisters = allRegistersDB
                        .Where(register => (register.ProcedureName.ToLower().Contains(procedureFilter.ToLower()) 
                        || register.DebtorName.ToLower().Contains(procedureFilter.ToLower())) 
                        && register.Appointment.Contains(appointmentFilter))
                        .ToList();
                }
                else if (!string.IsNullOrEmpty(procedureFilter))
                {
                    allRegisters = allRegistersDB
                        .Where(register => register.ProcedureName.ToLower().Contains(procedureFilter.ToLower()) 
                        || register.DebtorName.ToLower().Contains(procedureFilter.ToLower()))
                        .ToList();
                }
                else if (!string.IsNullOrEmpty(appointmentFilter))
                {
                    allRegisters = allRegistersDB
                        .Where(register => register.Appointment.Contains(appointmentFilter))
                        .ToList();
                }
                // Paging runs after filtering, so skipOffSet counts filtered rows. No date sort is
                // applied here, so rows keep the order MassiveRegisterBO returns.
                List<MassiveRegisterModel> currentRegisters = allRegisters
                    .Skip(skipOffSet)
                    .Take(rowLimit)
                    .ToList();
                List<ProcedureModel> allProcedures = MassiveRegisterBO.GetAllProcedures();
                model = new RegisterInfoModel
                {
                    CurrentRegisters = currentRegisters,
                    Procedures = allProcedures,
                    AllMassiveRegisters = allRegisters
                };
            }
            else if (Common.IsNpgsqlConnection(DB.g_Connection))
            {
                // Filtering and paging both happen in MassiveRegisterBO on this path, and a second
                // call fetches the full filtered set.
                List<MassiveRegisterModel> currentRegisters = MassiveRegisterBO
                    .GetRegistrationsByPageWithFilters(pageIndex, procedureFilter, appointmentFilter, 10);
                List<MassiveRegisterModel> allRegisters = MassiveRegisterBO.GetAllRegistrationsByFilter(procedureFilter, appointmentFilter);
                List<ProcedureModel> allProcedures = MassiveRegisterBO.GetAllProcedures();
                model = new RegisterInfoModel
                {
                    CurrentRegisters = currentRegisters,
                    Procedures = allProcedures,
                    AllMassiveRegisters = allRegisters
                };
            }
            else
            {
                throw new Exception("Неподходящий тип БД");
            }
            return model;
        }
        /// <summary>
        /// The write methods delegate to MassiveRegisterBO unchanged, with no connection-type check
        /// here.
        /// </summary>
        public static void DeleteFromDB(Guid guid)
        {
            MassiveRegisterBO.DeleteById(guid);
        }
        public static void AddToDB(MassiveRegisterModel model)
        {
            MassiveRegisterBO.AddRegistration(model);
        }
        public static void UpdateInDB(MassiveRegisterModel model)
        {
            MassiveRegisterBO.UpdateRegistration(model);
        }
    }
}
