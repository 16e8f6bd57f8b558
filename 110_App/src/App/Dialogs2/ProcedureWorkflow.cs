/*
 * Runs the setup steps for a loaded bankruptcy procedure inside a transaction owned by the caller,
 * and builds the case folder tree on disk. ProcessProcedure seeds five fund rows, checks the
 * status record, creates appointments from a task template and creates the folders. It then either
 * builds a monthly payment schedule or, for a final procedure type, writes the court procedure
 * record. Database work shares the one transaction passed in, but the folders are created outside
 * it, so on failure the catch deletes the folder tree this call created and rethrows, leaving the
 * rollback to the caller.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using GARTARO.Domain;
using AmaCore;
using App.DocumentScanning;
using App.Persistence;
using Dialogs;
using Persistence;
using OBVEVO.Domain.Procedures;
using log4net;

namespace App.Dialogs2
{
    internal class ProcedureWorkflow
    {
        private IDbConnection connection;
        private ILog log = LogManager.GetLogger(typeof(ProcedureWorkflow));

        public ProcedureWorkflow(IDbConnection connection)
        {
            this.connection = connection;
        }

        public void ProcessProcedure(CourtProcedureInfo procedure, Guid userId,
            IDbTransaction transaction)
        {
            // createdPath stays empty until CreateCaseFolders returns, and is null when the folder
            // already existed, so the catch never deletes a folder that was there before this
            // call.
            string createdPath = string.Empty;
            var debtorName = procedure.Debtor.ShortName;
           
            try
            {
                Log(debtorName, "Начало! Cоздание основной структуры папки дела...");
                this.SeedFunds(procedure.ManProcId, transaction);
                Log(debtorName, "Начало! Cоздание папки по процедуре банкротства...");
                this.CheckStatusRecord(procedure.ManProcId, transaction);
                Log(debtorName, "Начало! Cоздание дела должника...");
                this.CreateAppointments(procedure, userId, transaction);
                Log(debtorName, "Начало! Cоздание папки в СУД...");
                createdPath = this.CreateCaseFolders(procedure, transaction);
                // A non-final type gets a payment schedule only when Cost parses, in the current
                // culture, as a positive decimal; otherwise the user is told and processing
                // continues without one. A final type writes the court procedure instead.
                if (!this.IsFinalProcedure(procedure.ProcedureType, transaction))
                {
                    decimal v;
                    if (decimal.TryParse(procedure.Cost, out v) && v > 0)
                    {
                        Log(debtorName, "Начало! Cоздание профиля платежа...");
                        this.BuildPaymentSchedule(procedure, transaction);
                    }
                    else
                    {
                        MessageDisplay.ShowInformation(null, "Стоимость процедуры некорректна, профиль платежа не был создан.");
                    }
                }
                else
                {
                    Log(debtorName, "Начало! Cоздание профиля зарплаты...");
                    this.WriteCourtProcedure(procedure, userId, transaction);
                }
            }
            catch (Exception)
            {
                if (!string.IsNullOrEmpty(createdPath))
                {
                    Log(debtorName, "Ошибка! Начало отката. Удаление папок...");
                    this.DeleteFolder(createdPath);
                    Log(debtorName, "Ошибка обработана, откат операции.");
                }
                // throw; keeps the original exception and stack trace, and the database
                // transaction is left for the caller to roll back.
                throw;
            }
        }

#region ManGuide

        private void CheckStatusRecord(Guid procedureId, IDbTransaction transaction)
        {
            StatusStore store = new StatusStore(connection);
            if (!store.HasRecord(procedureId, transaction))
                store.RemoveRecord(procedureId, transaction);
        }

#endregion
#region SeedLog

        /// <summary>
        /// All five fund rows are built in one in-memory set and saved with a single SaveFunds call
        /// in the given transaction.
        /// </summary>
        private void SeedFunds(Guid procedureId, IDbTransaction transaction)
        {
            y funds = new y();
            this.AddDepositFunds(procedureId, funds);
            this.AddCashFunds(procedureId, funds);
            this.AddOwnFunds(procedureId, funds);
            this.AddPledgedFunds(procedureId, funds);
            this.AddMortgageFunds(procedureId, funds);
            FundsRepository repository = new FundsRepository(connection);
            repository.SaveFunds(funds, transaction);
        }

        /// <summary>
        /// Each Add*Funds method adds one row with a fresh id, the procedure id, a display title
        /// and an AccountingGroupsEnum value converted to int. The methods differ only in the
        /// title, the group and the two boolean fields C and D.
        /// </summary>
        private void AddDepositFunds(Guid procedureId, y funds)
        {
            var row = funds.A.G();
            row.A = Guid.NewGuid();
            row.a = procedureId;
            row.C = true;
            row.D = true;
            row.B = "Обеспеченные средства (в депозите арбитражного суда)";
            row.d = Convert.ToInt32(AccountingGroupsEnum.DebtorsFounds);
            row.E = true;
            funds.A.A(row);
        }

        private void AddCashFunds(Guid procedureId, y funds)
        {
            var row = funds.A.G();
            row.A = Guid.NewGuid();
            row.a = procedureId;
            row.C = true;
            row.D = false;
            row.B = "Наличные средства (на свободном остатке)";
            row.d = Convert.ToInt32(AccountingGroupsEnum.Cashbox);
            row.E = true;
            funds.A.A(row);
        }

        private void AddOwnFunds(Guid procedureId, y funds)
        {
            var row = funds.A.G();
            row.A = Guid.NewGuid();
            row.a = procedureId;
            row.C = false;
            row.D = false;
            row.B = "Поступления от профессионального арбитражного управляющего";
            row.d = Convert.ToInt32(AccountingGroupsEnum.OwnFoundsAU);
            row.E = true;
            funds.A.A(row);
        }

        private void AddPledgedFunds(Guid procedureId, y funds)
        {
            var row = funds.A.G();
            row.A = Guid.NewGuid();
            row.a = procedureId;
            row.C = true;
            row.D = false;
            row.B = "Обеспеченные средства (не в сумме требований кредиторов)";
            row.d = Convert.ToInt32(AccountingGroupsEnum.Makings);
            row.E = true;
            funds.A.A(row);
        }

        private void AddMortgageFunds(Guid procedureId, y funds)
        {
            var row = funds.A.G();
            row.A = Guid.NewGuid();
            row.a = procedureId;
            row.C = true;
            row.D = false;
            row.B = "Финансирование за счет обеспеченных средств (ипотека)";
            row.d = Convert.ToInt32(AccountingGroupsEnum.Mortgage);
            row.E = true;
            funds.A.A(row);
        }
        #endregion

        /// <summary>
        /// The task template for the procedure type is loaded once and used twice: first to build
        /// and save this procedure's task set, then to create appointments for the loaded user.
        /// </summary>
        private void CreateAppointments(CourtProcedureInfo procedure, Guid userId, IDbTransaction transaction)
        {
            AppointmentRepository ap = new AppointmentRepository(connection);
            z template = ap.LoadTaskSet(procedure.ProcedureType, transaction);
            A taskSet = ap.BuildTaskSet(template, procedure.ManProcId);
            ap.SaveTaskSet(taskSet, transaction);

            User user = ap.GetUser(userId, transaction);
            ap.CreateAppointments(procedure, template, user, transaction);
        }

   
        #region CourtFileSystem
        /// <summary>
        /// Creates the case folder and a fixed set of subfolders. Directory.CreateDirectory does
        /// not fail on folders that already exist, so a rerun goes through. The path is returned
        /// only when the top folder was new, so the caller removes only what this call created.
        /// </summary>
        private string CreateCaseFolders(CourtProcedureInfo procedure, IDbTransaction transaction)
        {
            DocumentStorage S = new DocumentStorage(connection);
            string path = S.GetLinkedPath(procedure.ManagerId, procedure.Debtor.Id, procedure.ProcedureType, transaction);
            bool isExists = Directory.Exists(path);

            if(!isExists) Directory.CreateDirectory(path);

            string pathMP = System.IO.Path.Combine(path, "Первоначальная информация");
            Directory.CreateDirectory(pathMP);

            Directory.CreateDirectory(System.IO.Path.Combine(pathMP, "Бухгалтерская отчетность"));
            Directory.CreateDirectory(System.IO.Path.Combine(pathMP, "Документы, свидетельствующие об уведомлении ФНС России"));
            Directory.CreateDirectory(System.IO.Path.Combine(pathMP, "Кредитный договор и приложения к нему"));
            Directory.CreateDirectory(System.IO.Path.Combine(pathMP, "Реестр требований кредиторов"));
            Directory.CreateDirectory(System.IO.Path.Combine(pathMP, "Уведомления о поступлении денежных средств"));

            Directory.CreateDirectory(System.IO.Path.Combine(path, "Документы в Отчет АУ"));
            Directory.CreateDirectory(System.IO.Path.Combine(path, "Документы, свидетельствующие об уведомлении ФНС России"));
            Directory.CreateDirectory(System.IO.Path.Combine(path, "Кредитный договор и приложения к нему"));
            Directory.CreateDirectory(System.IO.Path.Combine(path, "Отчетность должника"));
            // This folder was already created above as pathMP; creating it again is a no-op.
            Directory.CreateDirectory(System.IO.Path.Combine(path, "Первоначальная информация"));
            Directory.CreateDirectory(System.IO.Path.Combine(path, "Подготовленные документы"));
            Directory.CreateDirectory(System.IO.Path.Combine(path, "Реестр требований кредиторов"));
            Directory.CreateDirectory(System.IO.Path.Combine(path, "Сведения об открытии счетов"));
            Directory.CreateDirectory(System.IO.Path.Combine(path, "Судебные документы"));
            Directory.CreateDirectory(System.IO.Path.Combine(path, "Уведомления о поступлении денежных средств"));

            return isExists ? null : path;
        }

        /// <summary>
        /// Cleanup by procedure id: the folder is found through DocumentStorage.GetDirectoryPath
        /// with a null transaction and then deleted recursively if it exists.
        /// </summary>
        public void DeleteProcedureFolders(Guid procedureId)
        {
            DocumentStorage S = new DocumentStorage(connection);
            string path = S.GetDirectoryPath(procedureId, null);
            this.DeleteFolder(path);
        }
        /// <summary>Удаление папки</summary>
        /// <param name="path">Путь к удаляемой папке</param>
        private void DeleteFolder(string path)
        {
            // The Exists check means a missing or already removed folder is not treated as an
            // error.
            if (Directory.Exists(path)) Directory.Delete(path, true);
        }
        #endregion

        #region Profile

        /// <summary>
        /// Посторение графика платежей
        /// </summary>
        /// <param name="procedure">Процедура банкротства</param>
        /// <param name="transaction">Транзакция</param>
        private void BuildPaymentSchedule(CourtProcedureInfo procedure, IDbTransaction transaction)
        {
            var code = procedure.ProcedureType;
            if(code == DatabaseHelpers.GetGuid(DatabaseHelpers.DocumentKind.TypeTwoAlt) || code == DatabaseHelpers.GetGuid(DatabaseHelpers.DocumentKind.TypeFourAlt)) return; // Для этих процедур графика не будет
            // Dates that are not set stay DateTime.MinValue. FinishDT comes from DateResolution,
            // else from OrderDate, and marks the first month of the schedule; StartDT comes from
            // FinishDate and marks the last month. Strings are parsed with the current culture,
            // and when both dates fall in the same month, including when both are unset, nothing
            // is written.
            var StartDT = new DateTime();
            var FinishDT = new DateTime();
            if (!string.IsNullOrEmpty(procedure.DateResolution))
            {
                FinishDT = Convert.ToDateTime(procedure.DateResolution);
            }
            else if (!string.IsNullOrEmpty(procedure.OrderDate))
            {
                FinishDT = Convert.ToDateTime(procedure.OrderDate);
            }
            if (!string.IsNullOrEmpty(procedure.FinishDate))
                StartDT = Convert.ToDateTime(procedure.FinishDate);
           
            // если одинаковые месяцы
            if (FinishDT.Year == StartDT.Year && FinishDT.Month == StartDT.Month)
                return;
            D Manager = new ProcedureStore2(connection).GetProcedures(procedure.ManagerId, transaction);
            D.ggh Man = null;
            // The schedule is skipped when Manager.A.aH is 0; otherwise only the first row is
            // used.
            if (Manager.A.aH == 0)
                return;
            Man = Manager.A[0];

            //Внесение данных

            //данные
            CaseStore ya = new CaseStore(connection);

            // The first case found for Man.o is reused, or a new one is inserted from Man; either
            // way id_org is the link for the deadline inserted next.
            Guid id_org = Guid.Empty;
            //проверка есть ли эта организация или нужно создавать
            B spOrg = ya.FindCasesByNumber(Man.o, transaction);
            //если организация найдена - сформировать ссылку
            if (spOrg.A.Y > 0)
            {
                id_org = spOrg.A[0].A;
            }
            //иначе создание новой
            else
            {
                id_org = ya.InsertProcedure(Man, transaction);
            }
            //процедура
            Guid pu_id_org = ya.InsertDeadline(id_org, procedure.ManProcId, DateTime.Now, transaction);
            decimal Cost = Convert.ToDecimal(procedure.Cost);
            //ки начислениия
            int Index_NP = 0;
            string CodePayment = ya.ResolveStatusText(procedure.ProcedureType);
            //внесение данных в нп
            b sp = new b();
            //расчет периода
            foreach (var dtrew in GetMonths(FinishDT, StartDT))
            {
                // The installment index starts at 1 for the first month and grows by one for each
                // month.
                Index_NP++;
                //если Дата в списке не равана дате начала или не равна дате окончания
                if (dtrew.Year != FinishDT.Year || dtrew.Month != FinishDT.Month)
                    if (dtrew.Year != StartDT.Year || dtrew.Month != StartDT.Month)
                    {//добавление данных без изменений
                        // Months that are neither the first nor the last get the full Cost
                        // unchanged.
                        ya.AddInstallment(sp, StartDT, dtrew, Cost, pu_id_org, Index_NP, CodePayment);
                        continue;
                    }
                // Edge months are prorated by day. Example: FinishDT on the 15th of a 31-day
                // month, StartDT on the 10th of a 30-day month three months later, Cost 3000. The
                // first month gets 3000/31*(31-14) ≈ 1645.16, the two middle months get 3000 each,
                // and the last gets 3000/30*9 = 900. If StartDT is the 1st, its month would get 0,
                // so no row is added for it.
                decimal calc_cost = 0;
                if (dtrew.Year == FinishDT.Year && dtrew.Month == FinishDT.Month)
                {
                    //старт в месяц
                    calc_cost = Cost / DateTime.DaysInMonth(dtrew.Year, dtrew.Month) * (DateTime.DaysInMonth(FinishDT.Year, FinishDT.Month) - (FinishDT.Day - 1));
                }
                else
                {
                    //окончание в месяц, сумма до конца процедуры
                    calc_cost = Cost / DateTime.DaysInMonth(dtrew.Year, dtrew.Month) * (StartDT.Day - 1);
                }

                //добавление в списка СП с изменной величеной
                if (!(dtrew.Year == StartDT.Year && dtrew.Month == StartDT.Month && StartDT.Day == 1))
                    ya.AddInstallment(sp, StartDT, dtrew, calc_cost, pu_id_org, Index_NP, CodePayment);

            }
            // All collected installments are written in one call inside the transaction.
            ya.InsertInstallments(sp, transaction);
        }

        private void WriteCourtProcedure(CourtProcedureInfo procedure, Guid userId, IDbTransaction transaction)
        {
            CourtProcedureWriter writer = new CourtProcedureWriter(connection);
            writer.WriteProcedure(procedure, userId, transaction);
        }

        /// <summary>Возвращаем диапозон</summary>
        /// <param name="fromDate">От даты</param>
        /// <param name="toDate">До даты</param>
        /// <returns></returns>
        private IEnumerable<DateTime> GetMonths(DateTime fromDate, DateTime toDate)
        {
            // Count = the whole months between the two month starts, plus one; for example, March
            // to June of the same year gives 0*12 + (6-3+1) = 4. If toDate's month comes before
            // fromDate's, the count is negative and Enumerable.Range throws
            // ArgumentOutOfRangeException.
            return
                Enumerable.Range(0, (toDate.Year - fromDate.Year) * 12 + (toDate.Month - fromDate.Month + 1))
                          .Select(i => new DateTime(fromDate.Year, fromDate.Month, 1).AddMonths(i));
        }

        private bool IsFinalProcedure(Guid procedureType, IDbTransaction transaction)
        {
            ProcedureStore2 sp = new ProcedureStore2(connection);
            return sp.IsFinalProcedure(procedureType, transaction);
        }
        #endregion

        /// <summary>
        /// With a debtor name, the message is logged at Info level with that name as a prefix;
        /// otherwise the message is logged alone.
        /// </summary>
        private void Log(string debtorName, string message)
        {
            if (!string.IsNullOrEmpty(debtorName))
                this.log.InfoFormat("Обработка дела : {0} ||{1}", debtorName, message);
            else
                this.log.InfoFormat("{0}", message);
        }
    }
}
