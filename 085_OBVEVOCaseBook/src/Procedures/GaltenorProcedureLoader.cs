/*
 * Loads bankruptcy procedures from the remote case-book API service and turns its case cards into
 * Procedure records, with InAma set to false. One CaseBookAPIService instance is kept in a field
 * and created lazily. Each path that reaches the service first calls Login when the field is null,
 * then searches cards by tax number (GetCaseCards) or fetches one card by case number. Login and
 * GetCaseCards turn transport, security and service errors into plain exceptions with Russian
 * user-facing messages. GetProcedureByCaseNumber and GetJudgeName swallow errors after login and
 * return null. Stage texts and side categories are matched case-insensitively against fixed
 * Russian strings.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Common;
using OBVEVO.CaseBook.CaseBook;
using System.Net;

namespace OBVEVO.CaseBook.Procedures
{
    public class GaltenorProcedureLoader
    {
        /// <summary>
        /// Stays null until the first successful construction in Login; if the constructor throws,
        /// the field is not assigned, so the next call tries to log in again.
        /// </summary>
        private CaseBookAPIService _caseBookService;

        /// <summary>
        /// Every failure leaves this method as an Exception whose message is meant for the user,
        /// with the original error as the inner exception in all cases except the protocol message.
        /// </summary>
        private void Login()
        {
            var loginBytes = Convert.FromBase64String(@"BASE64_LOGIN_PLACEHOLDER");
            var passwordBytes = Convert.FromBase64String(@"BASE64_PASSWORD_PLACEHOLDER");
            var login = System.Text.Encoding.UTF8.GetString(loginBytes);
            var password = System.Text.Encoding.UTF8.GetString(passwordBytes);
            
            try
            {
                // An existing service is re-authenticated in place. A new one is built with the
                // credentials and configured with SetRepeatAttempts(1) and
                // SetRepeatTimeoutTicks(1000).
                if (_caseBookService != null)
                {
                    _caseBookService.Login(login, password);
                }
                else
                {
                    _caseBookService = new CaseBookAPIService(login, password);
                    _caseBookService.SetRepeatAttempts(1);
                    _caseBookService.SetRepeatTimeoutTicks(1000);
                }
            }
            catch (CaseBookException ex)
            {
                // A service error that carries a status code is reported as "wrong login or
                // password"; one without a code passes the service's own message through.
                if (ex.Code != null)
                {
                    throw new Exception(CreateBadAuthorizationMessage("Неверные логин или пароль"), ex);
                }
                else
                {
                    throw new Exception(CreateBadAuthorizationMessage(ex.Message), ex);
                }
            }
            catch (System.Net.WebException webException)
            {
                // When the server sent a response, its body, read through HTTPResponseReader,
                // becomes the reason; with no response at all the failure is treated as a
                // connection problem.
                if (webException.Response != null)
                {
                    var resp = HTTPResponseReader.ReadResponse(webException.Response as HttpWebResponse);
                    throw new Exception(CreateBadAuthorizationMessage(resp), webException);
                }
                    var badConnectionMessage = CreateBadConnectionMessage();
                    throw new Exception(badConnectionMessage, webException);
            }
            catch (System.ServiceModel.Security.MessageSecurityException exc)
            {
                // Message-security failures are reported as a wrong date, time or time zone on the
                // computer or router.
                var message = "Неправильно заданы дата, время или часовой пояс на компьютере или роутере";
                throw new Exception(message, exc);
            }
            catch (System.ServiceModel.EndpointNotFoundException exc)
            {
                var badConnectionMessage = CreateBadConnectionMessage();
                throw new Exception(badConnectionMessage, exc);
            }
            catch (System.Threading.ThreadAbortException)
            {
                // Rethrown unchanged so that the general handler below does not wrap a thread
                // abort.
                throw;
            }
            catch (Exception exc)
            {
                // IsSecurityProtocolError returns false when neither TLS 1.1 nor TLS 1.2 is
                // enabled. In that case the protocol message is thrown without the inner
                // exception; otherwise the error is reported as an authorization failure.
                if (!IsSecurityProtocolError())
                {
                    var erorrMessage = GetSecurityProtocolMessage();
                    throw new Exception(erorrMessage);
                }
                throw new Exception(CreateBadAuthorizationMessage(exc.Message), exc);
            }
        }

        private string CreateBadAuthorizationMessage(string message)
        {
            // Quotes the reason inside the fixed text, e.g. a reason of timeout gives "Авторизация
            // не пройдена, причина: \"timeout\".".
            return $"Авторизация не пройдена, причина: \"{message}\".";
        }

        private string CreateBadConnectionMessage()
        {
            return "Проблемы с подключением к сети интернет или удалённый ресурс временно недоступен";
        }

        /// <summary>
        /// Searches cards by the manager's own tax number. Only managers with is_accept_access and
        /// a non-empty INN are queried; otherwise an empty list is returned without contacting the
        /// service. Unlike GetProceduresByDebtorInn, inactive cards are kept.
        /// </summary>
        public List<Procedure> GetProcedures(Data.ManagerDS.ManagerRow mngRow)
        {
            if (!mngRow.is_accept_access)
                return new List<Procedure>();

            var managerName = StringUtils.ShortName(mngRow.firstname, mngRow.middlename, mngRow.lastname);
            managerName = managerName.Trim();
            var inn = string.Empty;
            if (!mngRow.IsinnNull())
                inn = mngRow.inn;

            if (string.IsNullOrEmpty(inn))
                return new List<Procedure>();

            var caseCardsFromGaltenor = GetCaseCards(inn);
            var procedures = new List<Procedure>();
            foreach (var item in caseCardsFromGaltenor)
                if (item.Bancruptcy != null && item.Bancruptcy.Debtor != null && !string.IsNullOrEmpty(item.Bancruptcy.Debtor.Inn))
                {
                    var pr = ProcedureFilling(item, managerName, inn);
                    procedures.Add(pr);
                }

            return procedures;
        }

        /// <summary>
        /// Returns the judge of the last entry in the card's Instances. Both login failures and
        /// lookup failures give null, because Login runs inside the try. An empty judge name is
        /// also turned into null, so callers never get an empty string.
        /// </summary>
        public string GetJudgeName(string caseNumber)
        {
            bool hasConnection = _caseBookService != null;
            CaseCard card = null;
            try
            {
                if (!hasConnection)
                    Login();

                card = _caseBookService.GetCaseCardByCaseNumber(caseNumber);

            }
            catch (Exception)
            {
                return null;
            }

            string judgeName = string.Empty;

            if (card != null)
            {
                if (card.Instances != null && card.Instances.Length > 0)
                {
                    CaseCardInstance inst = card.Instances.Last();
                    if (inst != null) judgeName = inst.Judge;
                }
            }

            if (!string.IsNullOrEmpty(judgeName))
            {
                return judgeName;
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Picks the first non-old procedure row whose name, lower-cased, either contains the given
        /// text or is contained in it. For example, the input "A B" matches a row named "a", and
        /// the input "a" matches a row named "A B". Returns null for empty input or when nothing
        /// matches.
        /// </summary>
        private Guid? GetProcedureType(string procedureName)
        {
            if (string.IsNullOrEmpty(procedureName)) return null;

            var ds = ProcedureBO.GetAllExceptOld();

            var sb = procedureName.ToLower();

            var b = ds.Procedure.Where(it => !it.IsnameNull()).FirstOrDefault(it => it.name.ToLower().Contains(sb) || sb.Contains(it.name.ToLower()));

            if (b != null)
                return b.procedure_id;

            return null;
        }   
        
        /// <summary>
        /// Searches cards by the debtor's tax number and keeps only active ones. If the INN is
        /// empty or no manager in the dataset has is_accept_access, it returns an empty list before
        /// any request is made.
        /// </summary>
        public List<Procedure> GetProceduresByDebtorInn(string debtorInn, Data.ManagerDS dsManager)
        {
            if (string.IsNullOrEmpty(debtorInn) || !GetManagers(dsManager).Any())
                return new List<Procedure>();

            var caseCardsFromGaltenor = GetCaseCards(debtorInn);
            var procedures = new List<Procedure>();
            foreach (var card in caseCardsFromGaltenor)
            {
                // The debtor side is chosen in falling priority: category "должник" (debtor) with
                // Type 1, then any "должник" side, then an "ответчик" (defendant) side. Categories
                // are compared exactly after lower-casing.
                var debtorSide = card.Sides.FirstOrDefault(it => it.Category != null && it.Category.ToLower() == "должник" && it.Type == 1);
                if (debtorSide == null)
                {
                    debtorSide = card.Sides.FirstOrDefault(it => it.Category != null && it.Category.ToLower() == "должник");
                }
                if (debtorSide == null)
                {
                    debtorSide = card.Sides.FirstOrDefault(it => it.Category != null && it.Category.ToLower() == "ответчик");
                }

                // Sides whose category is arbitration manager, with or without the applicant note.
                // The query is deferred and is re-run for each FirstOrDefault in the loop below.
                var managerSides = card.Sides.Where(it => it.Category != null && (it.Category.ToLower() == "арбитражный управляющий" || it.Category.ToLower() == "арбитражный управляющий (заявитель)"));
                CaseSide managerSide = null;
                // The first accessible manager, in dataset order, whose INN equals a manager
                // side's INN decides which side is used. Later managers are not checked after a
                // match.
                foreach (Data.ManagerDS.ManagerRow manager in GetManagers(dsManager))
                {
                    var innManager = string.Empty;
                    if (!manager.IsinnNull()) innManager = manager.inn;
                    // Managers without a tax number are skipped, so only a real INN can select a
                    // manager side.
                    if (string.IsNullOrEmpty(innManager))
                        continue;

                    var managerSideWithCurrentManger = managerSides.FirstOrDefault(it => it.Inn == innManager);
                    if (managerSideWithCurrentManger != null)
                    {
                        managerSide = managerSideWithCurrentManger;
                        break;
                    }
                }

                // The chosen debtor side must carry exactly the requested INN and a non-empty
                // name; otherwise the card is ignored even if it came back from the INN search.
                if (debtorSide != null && (!string.IsNullOrEmpty(debtorSide.Inn)) && debtorInn == debtorSide.Inn && (!string.IsNullOrEmpty(debtorSide.Name)))
                {
                    var managerName = string.Empty;
                    var managerInn = string.Empty;
                    // With no matching manager, both values stay empty and ProcedureFilling
                    // substitutes "не удалось определить" ("could not be determined") and "-".
                    if (managerSide != null)
                    {
                        managerInn = managerSide.Inn;
                        managerName = GetManagerNameFromCourtProceedingName(managerSide.Name);                    
                    }
                    var pr = ProcedureFilling(card, managerName, managerInn);
                    if (pr.IsActive)
                    {
                        procedures.Add(pr);
                    }
                }
            }

            return procedures;
        }

        /// <summary>
        /// Login runs outside the try, so its exceptions reach the caller. Any later error,
        /// including the card lookup, gives null. Null is also returned when there is no card, or
        /// when its debtor side lacks an INN or a name.
        /// </summary>
        public Procedure GetProcedureByCaseNumber(string casenumber, Data.ManagerDS dsManager)
        {
            bool hasConnection = _caseBookService != null;

            if (!hasConnection) Login();

            try
            {
                CaseCard card = _caseBookService.GetCaseCardByCaseNumber(casenumber);
                if (card != null)
                {
                    // Unlike GetProceduresByDebtorInn, the debtor side here is the first side
                    // whose lower-cased category merely contains "должник".
                    var debtorSide = card.Sides.FirstOrDefault(it => it.Category != null && it.Category.ToLower().Contains("должник"));
                    if (debtorSide == null) return null;
                    if (string.IsNullOrEmpty(debtorSide.Inn)) return null;
                    if (string.IsNullOrEmpty(debtorSide.Name)) return null;
                    var managerSides = card.Sides.Where(it => it.Category != null && (it.Category.ToLower() == "арбитражный управляющий" || it.Category.ToLower() == "арбитражный управляющий (заявитель)"));
                    CaseCardSide managerSide = null;
                    foreach (Data.ManagerDS.ManagerRow manager in GetManagers(dsManager))
                    {
                        var innManager = string.Empty;
                        if (!manager.IsinnNull()) innManager = manager.inn;
                        var managerSideWithCurrentManger = managerSides.FirstOrDefault(it => it.Inn == innManager);
                        if (managerSideWithCurrentManger != null)
                        {
                            managerSide = managerSideWithCurrentManger;
                            break;
                        }
                    }

                    // A card counts as active unless its FinishState equals
                    // BankruptcyFinishState.Done.
                    var att = new Procedure()
                    {
                        IsActive = (card.FinishState != (int)BankruptcyFinishState.Done),
                    };

                    if (managerSide != null)
                    {
                        if (!string.IsNullOrEmpty(managerSide.Name))
                            att.ManagerName = GetManagerNameFromCourtProceedingName(managerSide.Name);

                        if (!string.IsNullOrEmpty(managerSide.Inn))
                            att.ManagerInn = managerSide.Inn;

                    }

                    // Missing manager data falls back to the same placeholders that
                    // ProcedureFilling uses.
                    if (string.IsNullOrEmpty(att.ManagerInn))
                        att.ManagerInn = "-";

                    if (string.IsNullOrEmpty(att.ManagerName))
                        att.ManagerName = "не удалось определить";

                    att.Inn = debtorSide.Inn;
                    att.DebtorName = debtorSide.Name;
                    att.Ogrn = string.Empty;

                    if (!string.IsNullOrEmpty(debtorSide.Ogrn))
                        att.Ogrn = debtorSide.Ogrn;

                    att.RegistrationDate = card.RegistrationDate;
                    att.CaseNumber = card.Number;
                    att.InAma = false;

                    // The procedure type stays unset when the card has no bankruptcy info or no
                    // stage text. An unknown stage also gives null through GetCaseStageByName.
                    if (card.BankruptInfo != null && !string.IsNullOrEmpty(card.BankruptInfo.BankruptStage))
                    {
                        att.ProcedureTypeId = GetCaseStageByName(card.BankruptInfo.BankruptStage);
                    }

                    return att;
                }
                else
                {
                    return null;
                }
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>
        /// Login runs before the INN check, so even an empty INN creates the service before the
        /// empty list is returned.
        /// </summary>
        private List<ShortCaseInfo> GetCaseCards(string inn)
        {
            bool hasConnection = _caseBookService != null;

            if (!hasConnection) Login();
            if (!string.IsNullOrEmpty(inn))
            {
                try
                {
                    return _caseBookService.GetCaseCardsByInn(inn);
                }
                catch (System.ServiceModel.Security.MessageSecurityException exc)
                {
                    var message = "Неправильно заданы дата, время или часовой пояс на компьютере или роутере";
                    throw new Exception(message, exc);
                }
                catch (CaseBookException exc)
                {
                    // A BadRequest from the service means "nothing found" here and yields an empty
                    // list. Any other service error becomes an "error loading procedures" message
                    // that carries the service's reason.
                    if (exc.Code == System.Net.HttpStatusCode.BadRequest)
                    {
                        return new List<ShortCaseInfo>();
                    }
                    var message = $"Ошибка при загрузке процедур, причина: {exc.Message}";
                    throw new Exception(message, exc);
                }
                catch (System.ServiceModel.EndpointNotFoundException exc)
                {
                    var badConnectionMessage = CreateBadConnectionMessage();
                    throw new Exception(badConnectionMessage, exc);
                }
                catch (System.Threading.ThreadAbortException)
                {
                    throw;
                }
                catch (Exception exc)
                {
                    // Same protocol check as in Login: without TLS 1.1 or 1.2 enabled, the
                    // protocol message is thrown without the inner exception.
                    if (!IsSecurityProtocolError())
                    {
                        var erorrMessage = GetSecurityProtocolMessage();
                        throw new Exception(erorrMessage);
                    }
                    var message = $"Ошибка при загрузке процедур, причина: {exc.Message}";
                    throw new Exception(message, exc);
                }
            }
            else
                return new List<ShortCaseInfo>();
        }

        /// <summary>
        /// A card without a bankruptcy block or without its debtor gets "-" as the debtor's name
        /// and tax number.
        /// </summary>
        private Procedure ProcedureFilling(ShortCaseInfo card, string managerName, string managerInn)
        {
            // The debtor address is copied only when both the bankruptcy block and its debtor
            // exist; otherwise it stays empty.
            var addres = string.Empty;
            if (card.Bancruptcy != null && card.Bancruptcy.Debtor != null)
                addres = card.Bancruptcy.Debtor.Address;
            var pro = new Procedure
            {
                IsActive = card.IsActive,
            };
            // Empty manager values become the placeholder text and "-", so the result never has a
            // blank manager name or INN.
            pro.ManagerName = ((!string.IsNullOrEmpty(managerName)) ? managerName : "не удалось определить");
            pro.ManagerInn = ((!string.IsNullOrEmpty(managerInn)) ? managerInn : "-");
            pro.DebtorName = (card.Bancruptcy?.Debtor != null) ? card.Bancruptcy.Debtor.Name : "-";
            pro.Inn = ((card.Bancruptcy?.Debtor != null) ? card.Bancruptcy.Debtor.Inn : "-");
            // Unlike the debtor name and INN, a missing debtor leaves Ogrn empty rather than "-".
            // Snils is always empty for cards.
            pro.Ogrn = (card.Bancruptcy?.Debtor != null) ? card.Bancruptcy.Debtor.Ogrn : string.Empty;
            pro.Snils = string.Empty;
            pro.CaseNumber = card.Number;
            pro.InAma = false;
            pro.RegistrationDate = card.RegistrationDate;
            // The stage text of the bankruptcy block is mapped to a procedure type id. The id is
            // null when there is no bankruptcy block or the stage is not recognised.
            pro.ProcedureTypeId = ((card.Bancruptcy != null) ? GetCaseStageByName(card.Bancruptcy.CaseStage) : null);
            pro.DebtorAddress = addres;
            pro.CourtName = card.CourtName;
            
            return pro;
        }

        /// <summary>
        /// Accepts the full Russian stage name, its abbreviation, or the citizen variant, in any
        /// letter case. For example, "РИ" is lowered to "ри" and gives the PropertyRealization
        /// guid. Any other text, or empty text, gives null.
        /// </summary>
        private Guid? GetCaseStageByName(string bancruptTypeCode)
        {
            if (string.IsNullOrEmpty(bancruptTypeCode)) return null;
            switch (bancruptTypeCode.ToLower())
            {
                case "реструктуризация долгов":
                case "рд":
                case "реструктуризация долгов гражданина":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.DebtRestructuring);
                case "реализация имущества":
                case "ри":
                case "реализация имущества гражданина":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.PropertyRealization);
                case "наблюдение":
                case "н":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.ObservationNew);
                case "конкурсное производство":
                case "кп":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.CompetitiveProceedingsNew);
                case "отсутствующий должник":
                case "од":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.AbsentDebtorNew);
                case "внешнее управление":
                case "ву":
                    return DBCommon.GetGuid(DBCommon.ManagerProcedureType.ExternalManagementNew);                
            }
            return null;
        }

        /// <summary>
        /// Removes the prefixes "к/у", "в/у" and "ф/у" wherever they occur, then splits on single
        /// spaces. Exactly three parts are read as last name, first name and patronymic and passed
        /// to ShortName, so "A B C" becomes ShortName("B", "C", "A"). Any other part count,
        /// including one raised by a leftover leading space or a double space, returns the stripped
        /// text unchanged. Null gives an empty string.
        /// </summary>
        private string GetManagerNameFromCourtProceedingName(string managerFullName)
        {
            if (managerFullName == null)
                return string.Empty;

            var prefixes = new string[] { "к/у", "в/у", "ф/у" };
            foreach (var prefix in prefixes)
            {
                managerFullName = managerFullName.Replace(prefix, "");
            }

            var digits = managerFullName.Split(new char[] { ' ' });
            if (digits.Length == 3)
            {
                string lastName = string.Empty;
                string firstName = string.Empty;
                string patronymic = string.Empty;
                if (digits.Length >= 1) lastName = digits[0];
                if (digits.Length >= 2) firstName = digits[1];
                if (digits.Length >= 3) patronymic = digits[2];
                var name = StringUtils.ShortName(firstName, patronymic, lastName);
                if (!string.IsNullOrEmpty(name)) name = name.Trim();
                return name;
            }
            else
            {
                return managerFullName;
            }
        }

        /// <summary>
        /// Returns only managers with is_accept_access, copied into a new list on each call. A null
        /// dataset or an empty Manager table gives an empty sequence.
        /// </summary>
        private IEnumerable<Data.ManagerDS.ManagerRow> GetManagers(Data.ManagerDS dsManager)
        {
            if (dsManager == null || !dsManager.Manager.Any())
                return Enumerable.Empty<Data.ManagerDS.ManagerRow>();

            return dsManager.Manager.Where(x => x.is_accept_access).ToList();
        }

        /// <summary>
        /// The name reads inverted: this returns false exactly when the process-wide
        /// ServicePointManager.SecurityProtocol has neither TLS 1.1 nor TLS 1.2 set, and callers
        /// treat false as the protocol problem.
        /// </summary>
        private bool IsSecurityProtocolError()
        {
            if
            (
                (System.Net.ServicePointManager.SecurityProtocol & (System.Net.SecurityProtocolType.Tls11 | System.Net.SecurityProtocolType.Tls12)) == 0
            )
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Tells the user that the current encryption protocol is not supported and asks them to
        /// install .NET Framework 4.5 or later, then retry the exchange.
        /// </summary>
        private string GetSecurityProtocolMessage()
        {
            var sb = new System.Text.StringBuilder();
            sb.Append("Текущий протокол шифрования, используемый при подключении, не поддерживается.");
            sb.Append(" Установите .Net Framework версии 4.5 или выше на локальный компьютер и попробуйте повторить обмен данных.");
            return sb.ToString();
        }

    }
}
