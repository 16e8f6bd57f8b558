/*
 * Handles prosecution and control-person requests for one procedure, taking string or JSON
 * arguments and returning JSON, a flag or nothing. Each public method calls ProsecutionBO or
 * ControlPersonBO, which are built over the connection and procedure id given to the constructor.
 * Most failures are logged and shown as a warning on the owning form, and the caller gets null or
 * no effect instead of an exception. Adding and editing also report usage statistics through the
 * bridge. The two claim-statement methods return a callback id at once and do their work on a
 * background task. When that task ends they report success or failure by calling a script function
 * in the WebBrowser with the same id.
 */
using GARTARO.Subsidiary.Data;
using GARTARO.Subsidiary.Data.BO;
using GARTARO.Subsidiary.Forms.Models;
using Interop.Datamart;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Domain.Procedures;
using OBVEVO.WebForms.Browsers;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;

namespace GARTARO.Subsidiary.Forms.Controllers
{
    internal class CProsecution
    {
        /// <summary>
        /// Both business objects get the same connection and procedure id, so every read and write
        /// in this class goes through that one procedure id.
        /// </summary>
        private readonly ProsecutionBO _prosecutionBO = null;
        private readonly ControlPersonBO _controlPersonBO = null;
        /// <summary>
        /// Owner of all warnings and dialogs; its Invoke is also how background tasks run bridge
        /// calls on the UI thread.
        /// </summary>
        private Form _subsidiaryView;
        /// <summary>
        /// Receives the script callbacks that report claim-statement results, always through its
        /// own Invoke.
        /// </summary>
        private WebBrowser _webBrowser;
        private ISubsidiaryBridge _subsidiaryBridge;
        private ILog _log = LogManager.GetLogger(typeof(CProsecution));
        /// <summary>
        /// Passed on to bridge calls that open dialogs or generate documents for this procedure.
        /// </summary>
        private Guid _manprocId;

        public CProsecution(Form subsidiaryView, WebBrowser browser, IDbConnection conn, Guid manprocId, ISubsidiaryBridge bridge)
        {
            _subsidiaryView = subsidiaryView;
            _controlPersonBO = new GARTARO.Subsidiary.Data.BO.ControlPersonBO(conn, manprocId);
            _prosecutionBO = new GARTARO.Subsidiary.Data.BO.ProsecutionBO(conn, manprocId);
            _subsidiaryBridge = bridge;
            _manprocId = manprocId;
            this._webBrowser = browser;
        }

        /// <summary>
        /// A non-numeric id throws ArgumentException to the caller, because the parse sits outside
        /// the try. Read or serialization failures are logged and warned about, and the method
        /// returns null.
        /// </summary>
        public string GetProsecutionById(string prosecutionIdStr)
        {
            int prosecutionId = 0;
            if (!int.TryParse(prosecutionIdStr, out prosecutionId))
                throw new ArgumentException("Идентификатор привлечения должен быть числом");

            try
            {
                Prosecution prosecution = this._prosecutionBO.GetById(prosecutionId);
                return JsonConvert.SerializeObject(prosecution);

            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при чтении из базы данных информации о привлечении.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при чтении из базы данных информации о привлечении.");
                return null;
            }
        }

        /// <summary>
        /// Statistics are sent only after the insert succeeds: one AddProsecution event every time,
        /// plus one AddControlPerson event when the new prosecution lists at least one control
        /// person. Any failure, including unreadable JSON, is logged and shown, and the caller gets
        /// no sign of it.
        /// </summary>
        public void AddProsecution(string prosecutionJson)
        {
            try
            {
                Prosecution prosecution = JsonConvert.DeserializeObject<Prosecution>(prosecutionJson);
                this._prosecutionBO.AddProsecution(prosecution);
                _subsidiaryBridge.SendDatamartStatistic(DMStatisticSections.AddProsecution);
                if (prosecution.ControlPersonIds.Count > 0)
                {
                    _subsidiaryBridge.SendDatamartStatistic(DMStatisticSections.AddControlPerson);
                }
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при добавлении привлечения", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при добавлении привлечения");
            }
        }

        public void EditProsecution(string prosecutionJson)
        {
            try
            {
                Prosecution prosecution = JsonConvert.DeserializeObject<Prosecution>(prosecutionJson);
                // Must run before UpdateProsecution, because afterwards the stored record would
                // already hold the new control person ids and no change could be detected.
                IList<int> oldControlPersonIds = GetOldControlPersonIdsForStatistics(prosecution.ProsecutionId);
                this._prosecutionBO.UpdateProsecution(prosecution);

                SendMultipleKDLStatistics(oldControlPersonIds, prosecution.ControlPersonIds);
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при редактировании привлечения", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при редактировании привлечения");
            }
        }

        /// <summary>
        /// Loads the stored control person ids for the comparison in SendMultipleKDLStatistics. Any
        /// failure is swallowed and gives null, which makes that method skip the statistic while
        /// the edit itself still goes ahead.
        /// </summary>
        private IList<int> GetOldControlPersonIdsForStatistics(int prosecutionId)
        {
            IList<int> oldControlPersonIds = null;
            try
            {
                Prosecution oldProsecution = this._prosecutionBO.GetById(prosecutionId);
                oldControlPersonIds = oldProsecution.ControlPersonIds;
            }
            catch { }
            return oldControlPersonIds;
        }

        /// <summary>
        /// Sends one AddControlPerson event when an edit leaves at least two control persons and
        /// the set differs from the stored one, either by count or by a new id missing from the old
        /// list. Examples: old [1,2] and new [1,3] sends; old [1,2] and new [2,1] does not; old [1]
        /// and new [1,2] sends because the counts differ. A new list of one id never sends, and
        /// neither does a null old list.
        /// </summary>
        private void SendMultipleKDLStatistics(IList<int> oldControlPersonIds, IList<int> newControlPersonIds)
        {
            if (newControlPersonIds != null && newControlPersonIds.Count >= 2 && oldControlPersonIds != null)
            {
                bool differenceExists = !(oldControlPersonIds.Count == newControlPersonIds.Count);

                bool diffControlPersonExists = false;
                // Membership is checked only when the counts match. With equal counts, one new id
                // missing from the old list already proves a difference, so the loop stops at the
                // first such id.
                if(!differenceExists)
                {
                    foreach (int newControlPersonId in newControlPersonIds)
                    {
                        if (!oldControlPersonIds.Contains(newControlPersonId))
                        {
                            diffControlPersonExists = true;
                            break;
                        }
                    }
                    differenceExists |= diffControlPersonExists;
                }

                if (differenceExists)
                {
                    _subsidiaryBridge.SendDatamartStatistic(DMStatisticSections.AddControlPerson);
                }
            }
        }

        /// <summary>
        /// Old prosecutions are handled as one list of SubsidiaryInfo records. Editing one loads
        /// the whole list, takes out the entry whose Номер matches, and lets the bridge dialog edit
        /// it. The whole list is then written back with UpdateOldProsecutions. A non-numeric id or
        /// an unmatched Номер does nothing, and a load error is warned about and stops the method.
        /// </summary>
        public void EditOldProsecution(string prosecutionIdStr)
        {
            int prosecutionId = 0;
            if (!int.TryParse(prosecutionIdStr, out prosecutionId))
                return;

            IList<SubsidiaryInfo> subsidiaryInfoList = null;
            try
            {
                subsidiaryInfoList = this._prosecutionBO.GetAllOldProsecutions();
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при чтении из базы данных привлечений созданных до версии 3.16.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при чтении из базы данных привлечений созданных до версии 3.16.");
                return;
            }

            SubsidiaryInfo item = subsidiaryInfoList.FirstOrDefault(op => op.Номер == prosecutionId);
            if (item != null)
            {
                subsidiaryInfoList.Remove(item);

                // A null result from the dialog skips the save entirely, so the stored list stays
                // as it was.
                SubsidiaryInfo newItem = this._subsidiaryBridge.OpenOldSubsidiaryForm(this._manprocId, item, this._subsidiaryView);
                if (newItem != null)
                {
                    // The matched entry is added back at the end of the list, and the full list
                    // then replaces the stored one.
                    subsidiaryInfoList.Add(item);
                    try
                    {
                        this._prosecutionBO.UpdateOldProsecutions(subsidiaryInfoList);
                    }
                    catch (Exception exc)
                    {
                        _log.Error("Произошла ошибка при сохранении изменений в привлечении, созданном до версии 3.16.", exc);
                        Alert.Warning(_subsidiaryView, "Произошла ошибка при сохранении изменений в привлечении, созданном до версии 3.16.");
                    }
                }

            }
        }

        /// <summary>
        /// A non-numeric id only warns that no id was given; a delete failure is logged and warned
        /// about.
        /// </summary>
        public void DeleteProsecution(string prosecutionIdStr)
        {
            int prosecutionId = 0;
            if (int.TryParse(prosecutionIdStr, out prosecutionId))
            {
                try
                {
                    this._prosecutionBO.DeleteProsecution(prosecutionId);
                }
                catch (Exception exc)
                {
                    _log.Error("Произошла ошибка при удалении привлечения из базы данных.", exc);
                    Alert.Warning(_subsidiaryView, "Произошла ошибка при удалении привлечения из базы данных.");
                }
            }
            else
            {
                Alert.Warning(_subsidiaryView, "Не задан идентификатор привлечения");
            }
        }

        /// <summary>
        /// Removes an old prosecution by rewriting the whole stored list without the entry whose
        /// Номер matches. A load failure here is only logged, with no warning. A non-numeric or
        /// unmatched id does nothing.
        /// </summary>
        public void DeleteOldProsecution(string oldProsecutionIdStr)
        {
            int prosecutionId = 0;
            if (int.TryParse(oldProsecutionIdStr, out prosecutionId))
            {
                IList<SubsidiaryInfo> subsidiaryInfoList = null;
                try
                {
                    subsidiaryInfoList = this._prosecutionBO.GetAllOldProsecutions();
                }
                catch (Exception exc)
                {
                    _log.Error("Произошла ошибка при чтении из базы всех привлечений созданных до версии 3.16.", exc);
                    return;
                }

                SubsidiaryInfo item = subsidiaryInfoList.FirstOrDefault(op => op.Номер == prosecutionId);
                if (item != null)
                {
                    subsidiaryInfoList.Remove(item);
                    try
                    {
                        this._prosecutionBO.UpdateOldProsecutions(subsidiaryInfoList);
                    }
                    catch (Exception exc)
                    {
                        _log.Error("Произошла ошибка при удалении записи о привлечении, созданного до версии 3.16.", exc);
                        Alert.Warning(_subsidiaryView, "Произошла ошибка при удалении записи о привлечении, созданного до версии 3.16.");
                    }
                }

            }
        }

        /// <summary>
        /// Creates one prosecution for each control person not yet in any prosecution, using the
        /// object GetByControlPerson builds for that person. Failures are handled per person: each
        /// is logged with its id and counted, and the loop goes on, so earlier successes are kept.
        /// A single warning at the end covers every failure. If the list cannot be loaded, nothing
        /// is created. No statistics are sent here.
        /// </summary>
        public void MoveControlPersonsToProsecutions()
        {
            IList<ControlPerson> controlPersonList = null;
            try
            {
                controlPersonList = this._controlPersonBO.GetWithoutProsecution();
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при получении списка КДЛ, которые не добавлены ни в одно привлечение.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при получении списка КДЛ, которые не добавлены ни в одно привлечение.");
                return;
            }

            int numberOfFailedCreations = 0;
            foreach (ControlPerson controlPerson in controlPersonList)
            {
                try
                {
                    Prosecution prosecution = this._prosecutionBO.GetByControlPerson(controlPerson);
                    this._prosecutionBO.AddProsecution(prosecution);
                }
                catch (Exception exc)
                {
                    _log.Error($"Произошла ошибка при создании привлечения, через кнопку переноса привлечений с вкладки \"Контролирующие должника лица\" (control_person_id={controlPerson?.ControlPersonId}).", exc);
                    numberOfFailedCreations++;
                    continue;
                }
            }

            if (numberOfFailedCreations > 0)
            {
                Alert.Warning(_subsidiaryView, "Произошла ошибка при создании одного или нескольких привлечений, через кнопку переноса привлечений с вкладки \"Контролирующие должника лица\".");
            }
        }

        /// <summary>
        /// Runs the same query as the move above but returns the list as JSON; it returns null
        /// after a warning on failure.
        /// </summary>
        public string GetControlPersonsWithoutProsecutions()
        {
            try
            {
                IList<ControlPerson> controlPersonList = this._controlPersonBO.GetWithoutProsecution();
                return JsonConvert.SerializeObject(controlPersonList);
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при получении списка КДЛ, по которым ещё не создано ни одного привлечения.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при получении списка КДЛ, по которым ещё не создано ни одного привлечения.");
                return null;
            }
        }

        /// <summary>
        /// Json.NET writes a dictionary as an object keyed by the id as text, for example
        /// {"7":"name"}. The method returns null after a warning on failure.
        /// </summary>
        public string GetControlPersonNames()
        {
            try
            {
                IDictionary<int, string> controlPersonNames = this._controlPersonBO.GetAllNamesByManprocId();
                return JsonConvert.SerializeObject(controlPersonNames);
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при получении списка наименований КДЛ.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при получении списка наименований КДЛ.");
                return null;
            }
        }

        /// <summary>
        /// The result has three states: true or false from the business object, or null when the
        /// JSON cannot be read or the check fails. Each null case has already been warned about, so
        /// callers must treat null as neither answer.
        /// </summary>
        public bool? IsUniqueProsecutionControlPersons(string prosecutionJson)
        {
            Prosecution prosecutionData = null;
            try
            {
                prosecutionData = JsonConvert.DeserializeObject<Prosecution>(prosecutionJson);
            }
            catch(Exception exc)
            {
                _log.Error("Произошла ошибка при десериализации объекта привлечения перед проверкой списка КДЛ.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при десериализации объекта привлечения перед проверкой списка КДЛ.");
                return null;
            }

            try
            {
                return this._prosecutionBO.IsUniqueProsecutionControlPersons(prosecutionData);
            }
            catch (Exception exc)
            {
                _log.Error("Произошла ошибка при загрузке привлечений из базы для проверки доступно ли сохранение заданного списка КДЛ.", exc);
                Alert.Warning(_subsidiaryView, "Произошла ошибка при загрузке привлечений из базы для проверки доступно ли сохранение заданного списка КДЛ.");
                return null;
            }
        }

        /// <summary>
        /// Returns a new callback id at once, before any work is done. The page later receives the
        /// same id through window.externalObj.success or window.externalObj.fail when the
        /// background task ends.
        /// </summary>
        public string OpenClaimStatementDocument(string prosecutionIdStr)
        {
            var callBackId = Guid.NewGuid();
            OpenClaimStatementDocumentAsync(prosecutionIdStr, callBackId);
            return callBackId.ToString();
        }

        private void OpenClaimStatementDocumentAsync(string prosecutionIdStr, Guid callBackId)
        {
            Task.Run<bool>(() =>
            {
                int prosecutionId = 0;
                if (!int.TryParse(prosecutionIdStr, out prosecutionId))
                {
                    Alert.Warning(_subsidiaryView, $"Не удалось распарсить идентификатор привлечения (ИД={prosecutionIdStr}).");
                    return false;
                }

                ProsecutionFull prosecution = null;
                try
                {
                    prosecution = this._prosecutionBO.GetFullById(prosecutionId);
                }
                catch (Exception exc)
                {
                    this._log.Error("Произошла ошибка при получении данных о привлечении, для формирования документа \"Заявление о привлечении к субсидиарной ответственности\".", exc);
                    Alert.Warning(_subsidiaryView, "Не удалось загрузить привлечение, для формирования документа \"Заявление о привлечении к субсидиарной ответственности\". Попробуйте сформировать документ позже.");
                    return false;
                }

                // Only prosecutions with exactly one control person whose contact has a ContactId
                // are handled. Two control persons, or one with no contact id, end with a warning
                // and a fail callback.
                if (prosecution.ControlPersons.Count != 1 || !prosecution.ControlPersons[0].Contact.ContactId.HasValue)
                {
                    Alert.Warning(_subsidiaryView, "Для выбранного привлечения формирование документа \"Заявление о привлечении к субсидиарной ответственности\" в настоящий момент не реализовано.");
                    return false;
                }

                // Yes also saves the document to file storage (isSaveFM true), No generates it
                // without saving, and Cancel stops with a fail callback.
                DialogResult dialogResult = MessageBox.Show(_subsidiaryView, "Вы хотите сохранить документ в файловое хранилище?", Application.ProductName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                if (dialogResult == DialogResult.Cancel)
                    return false;

                bool isSaveFM = (dialogResult == DialogResult.Yes);
                Action<Guid, ProsecutionFull, bool, IWin32Window> action = this._subsidiaryBridge.GenerateSubsidiaryLiabilityStatement;
                try
                {
                    // The bridge call runs on the form's UI thread through Invoke, since this code
                    // runs on a thread-pool thread. Invoke waits for the call and rethrows its
                    // exceptions, so they reach the catch below.
                    this._subsidiaryView.Invoke(action, this._manprocId, prosecution, isSaveFM, this._subsidiaryView);
                    return true;
                }
                catch (Exception exc)
                {
                    this._log.Error("Произошла ошибка при генерации документа \"Заявление о привлечении к субсидиарной ответственности\".", exc);
                    Alert.Warning(_subsidiaryView, "Не удалось сформировать документ \"Заявление о привлечении к субсидиарной ответственности\". Попробуйте сформировать документ позже.");
                    return false;
                }

            }).ContinueWith(t =>
            {
                // IsFaulted is tested first, so Result is read only from a task that finished
                // normally. The script receives the callback id with "TRUE" through success, or
                // "FALSE" through fail, and the call is marshalled to the browser's thread through
                // Invoke.
                if (!t.IsFaulted && t.IsCompleted && t.Result)
                    _webBrowser.Invoke((Action)(() => _webBrowser.InvokeScript("window.externalObj.success", callBackId, t.Result.ToString().ToUpper())));
                else
                    _webBrowser.Invoke((Action)(() => _webBrowser.InvokeScript("window.externalObj.fail", callBackId, false.ToString().ToUpper())));
            });
        }

        /// <summary>
        /// Uses the same callback pattern as OpenClaimStatementDocument but needs no prosecution
        /// id. The background task only asks the bridge's
        /// OpenSubsidiaryLiabilityStatementByFormActionProps to run for this procedure.
        /// </summary>
        public string OpenClaimStatementFormActionProps()
        {
            var callBackId = Guid.NewGuid();
            OpenClaimStatementFormActionPropsAsync(callBackId);
            return callBackId.ToString();
        }

        private void OpenClaimStatementFormActionPropsAsync(Guid callBackId)
        {
            Task.Run<bool>(() =>
            {
                Action<Guid, Form> action = this._subsidiaryBridge.OpenSubsidiaryLiabilityStatementByFormActionProps;
                try
                {
                    this._subsidiaryView.Invoke(action, this._manprocId, this._subsidiaryView);
                    return true;
                }
                catch (Exception exc)
                {
                    this._log.Error("Произошла ошибка при формировании документа \"Заявление о привлечении к субсидиарной ответственности\" через форму свойств мероприятий.", exc);
                    Alert.Warning(_subsidiaryView, "Не удалось сформировать документ \"Заявление о привлечении к субсидиарной ответственности\". Попробуйте сформировать документ позже.");
                    return false;
                }

            }).ContinueWith(t =>
            {
                // Reports success only when the bridge call returned without an exception; any
                // other outcome calls fail with "FALSE".
                if (!t.IsFaulted && t.IsCompleted && t.Result)
                    _webBrowser.Invoke((Action)(() => _webBrowser.InvokeScript("window.externalObj.success", callBackId, t.Result.ToString().ToUpper())));
                else
                    _webBrowser.Invoke((Action)(() => _webBrowser.InvokeScript("window.externalObj.fail", callBackId, false.ToString().ToUpper())));
            });
        }
    }
}
