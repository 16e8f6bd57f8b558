/*
 * Turns case-file hearing records into calendar appointments for one procedure and saves them.
 * GetCourtMessageInfos filters and sorts case records into court messages and turns numeric
 * hearing places into room labels. GetAvailableAppointments matches those messages against
 * existing appointments by procedure and minute-precision time. It builds new appointments for
 * unmatched messages and fills empty link, place and address fields on matched ones.
 * SaveAppointmentsToDB then creates or updates each appointment depending on whether its ID is
 * still Guid.Empty.
 */
using System;
using System.Collections.Generic;
using System.Text;
using GARTARO.Domain;
using System.Linq;
using OBVEVO.Data.BO;
using static OBVEVO.Data.DBCommon;
using log4net;
using OBVEVO.Common;
using OBVEVO.DataExchange;

namespace OBVEVO.CaseBook.CourtMessages
{

    /// <summary>
    /// Работа с календарем, отдает список не сохраненных мероприятий по делам из картотеки
    /// </summary>
    public class CalendarWorker
    {
        
        
      
        static log4net.ILog _log = log4net.LogManager.GetLogger(typeof(CalendarWorker));
        /// <summary>
        /// Получение списка заседаний по делам из картотеки
        /// </summary>
        /// <param name="caseBookInfo">Дела из картотеки</param>
        /// <returns>Заседания по делам из картотеки</returns>
        public IEnumerable<CourtMessageInfo> GetCourtMessageInfos(IEnumerable<CaseBookInfo> caseBookInfo)
        {
            List<CourtMessageInfo> caseHearingDatePlaceInfo = new List<CourtMessageInfo>();

            List<CaseBookInfo> cases = null;
            if (caseBookInfo != null)
            {
                // Records are ordered by Date before filtering, so the output keeps that order;
                // records without a HearingDate are dropped, which keeps HearingDate.Value below
                // from reading a null.
                cases = caseBookInfo.OrderBy(r => r.Date).Where(r => r.HearingDate != null).ToList();
            }
            else
            {
                // A null input yields an empty result rather than an exception.
                cases = new List<CaseBookInfo>();
            }

            foreach (var item in cases)
            {
                //если пришло число - это номер кабинета
                string roomNumber = string.Empty;
                int i = 0;
                // A place that parses as an integer is taken as a room number: "305" becomes "305
                // кабинет", while a non-numeric or null place is passed through unchanged.
                bool isNumber = int.TryParse(item.HearingPlace, out i);
                if (isNumber)
                {
                    roomNumber = string.Format("{0} кабинет", item.HearingPlace);
                }
                else
                {
                    roomNumber = item.HearingPlace;
                }
                CourtMessageInfo cased = new CourtMessageInfo()
                {
                    Date = item.HearingDate.Value,
                    CaseBookId = item.Id,
                    CourtName = item.Court,
                    
                    RoomNumber = roomNumber,
                    FileName = item.FilePath
                };

                caseHearingDatePlaceInfo.Add(cased);
            }
            return caseHearingDatePlaceInfo;
        }
        


        /// <summary>
        /// Returns only newly built appointments; matched existing appointments are changed in
        /// place on the objects passed in and are not part of the returned list.
        /// </summary>
        public List<Appointment> GetAvailableAppointments(IEnumerable<CourtMessageInfo> courtMessages,
                                                          IEnumerable<Appointment> existAppointments,
                                                          DataTransferProcedureInfo procInfo,
                                                          User user)
        {


            // When two existing appointments share a key, the first one seen is kept.
            Dictionary<string, Appointment> mappedAppointments = new Dictionary<string, Appointment>();
            foreach (var ae in existAppointments)
            {
                string key = GetAppointmentComparisonKey(ae.ManProcID.Value, ae.AppointmentDate);
                if (!mappedAppointments.ContainsKey(key))
                {
                    mappedAppointments.Add(key, ae);
                }
            }
            List<Appointment> appointments = new List<Appointment>();
            Dictionary<string, string> addressDict = new Dictionary<string, string>();
            var deptorDs = DeptorBO.GetById(procInfo.DebtorInfo.ID);
            // If no debtor row is found, the short name stays empty and the description carries
            // only the label.
            var deptorRow = deptorDs.Deptor.Count > 0 ? deptorDs.Deptor.First() : null;
            string firstDoc = string.Empty;
            if (deptorRow != null) firstDoc = DeptorBO.GetShortDebtorName(deptorRow);            
            foreach (var am in courtMessages)
            {

                //контрагент - суд
                string description = string.Format("Суд: {0}", firstDoc);


                DateTime date = am.Date;

                // The key always uses this procedure's ID, so existing appointments belonging to
                // another procedure never match.
                string key = GetAppointmentComparisonKey(procInfo.ManProcID, date);
                if (!mappedAppointments.ContainsKey(key))
                {
                    // Guid.Empty marks the appointment as not yet stored; SaveAppointmentsToDB
                    // uses it to choose create over update.
                    Appointment appointment = new Appointment()
                    {
                        ID = Guid.Empty,
                        AppointmentDate = date,
                        ShortDescription = description,
                        Type = (int)AppointmentType.CalendarHearing,
                        ManProcID = procInfo.ManProcID,
                        RefID = am.CaseBookId,
                        DebtorID = procInfo.DebtorInfo.ID,
                        IsUnread = true
                    };

                    if (!string.IsNullOrEmpty(am.FileName))
                    {
                        appointment.Url = GetReportUrl(procInfo.CaseBookProcedureId, am.CaseBookId, am.FileName);
                    }

                    //если комента не пустая то это кабинет в суде
                    appointment.HearingPlace = GetCourtRoomAddress(am);
                    // The description is built after HearingPlace is set, and it is rebuilt below
                    // whenever HearingPlace is filled in later.
                    appointment.Description = AppointmentBO.DescriptionHelper.GetDefaultDescription(appointment, deptorRow);
                    appointment.AssigneeId = user.Id;
                    appointment.AuthorID = user.Id;
                    appointment.TaskStatus = (int)AppointmentTaskStatusEnum.Open;
                    appointment.Histories = TaskHistoryHelper.CreateHistoryItem(user);
                    GetAddressSetter(appointment, am.CourtName, addressDict);
                    
                    appointments.Add(appointment);                                       
                    // Putting the new appointment into the map sends a later message at the same
                    // minute to the update branch, so messages at 10:30:15 and 10:30:45 give a
                    // single appointment.
                    mappedAppointments.Add(key, appointment);
                }
                
                //если у мероприятия пустой URL - обновим его пришедшим
                else
                {
                    var existApp = mappedAppointments[key];
                    // An existing link is never overwritten; only an empty one is filled from this
                    // message.
                    if (string.IsNullOrEmpty(existApp.Url))
                    {                        
                        if (!string.IsNullOrEmpty(am.FileName))
                        {
                            existApp.Url = GetReportUrl(procInfo.CaseBookProcedureId, am.CaseBookId, am.FileName);
                        }
                    }
                    // Unlike link and place, the address is rewritten on every match whenever the
                    // message has a court name.
                    GetAddressSetter(existApp, am.CourtName, addressDict);
                    // The place is filled only when it is empty and the message has a room number,
                    // and the description is regenerated to match.
                    if (string.IsNullOrEmpty(existApp.HearingPlace))
                    {
                        //если кабинет в суде пустой заполним
                        if (!string.IsNullOrEmpty(am.RoomNumber))
                        {
                            existApp.HearingPlace = GetCourtRoomAddress(am);
                            existApp.Description = AppointmentBO.DescriptionHelper.GetDefaultDescription(existApp, deptorRow);                            
                        }
                    }                    
                }
            }
            return appointments;
        }
        /// <summary>
        /// В этой функции выполняется обработка getter'а для получения адреса суда
        /// По-мимо это с оптимизацией обращений к контрагенту через базу данных
        /// </summary>
        /// <param name="app"></param>
        /// <param name="courtName"></param>
        /// <param name="addressDict"></param>
        private void GetAddressSetter(Appointment app, string courtName, Dictionary<string, string> addressDict)
        {
            //присваивание берем из словаря или получаем и кладем в словарь
            if (string.IsNullOrEmpty(courtName))
                return;
            // The cache lives for one GetAvailableAppointments call, so each distinct court name
            // is looked up once per call; an empty address is cached too, so a failed lookup is
            // not repeated.
            string address = string.Empty;
            if (!addressDict.ContainsKey(courtName))
            {
                address = GetAddress(courtName);
                addressDict.Add(courtName, address);
            }
            else
            {
                address = addressDict[courtName];
            }
            app.Address = address;
        }

        /// <summary>
        /// Returns base/Document/Pdf/{procedure}/{case}/{file}?isAddStamp=True, or an empty string
        /// if any part is missing; trailing slashes are trimmed from the configured base so that no
        /// double slash appears.
        /// </summary>
        private string GetReportUrl(Guid cbProcedureId, Guid cbId, string fileName)
        {
            if (cbProcedureId == Guid.Empty) return string.Empty;
            if (cbId == Guid.Empty) return string.Empty;
            if (string.IsNullOrEmpty(fileName)) return string.Empty;
            string _url = Settings.Instance.ALinkArbitr.TrimEnd(new[] { '/' });
            return string.Format(@"{0}/Document/Pdf/{1}/{2}/{3}?isAddStamp=True",
                _url, cbProcedureId, cbId, fileName);
        }

        private string GetAppointmentComparisonKey(Guid manProcID, DateTime appointmentDate)
        {
            // Seconds are dropped by the format, so times that differ only in seconds or fractions
            // produce the same key.
            return string.Format(@"{0}_{1}", manProcID, appointmentDate.ToString("dd.MM.yyyy HH:mm"));
        }

        /// <summary>
        /// Stops at the first failure: the error is logged and rethrown wrapped, appointments saved
        /// before it remain saved, and no list is returned.
        /// </summary>
        public IEnumerable<Appointment> SaveAppointmentsToDB(IEnumerable<Appointment> appointments)
        {
            List<Appointment> savedAppointments = new List<Appointment>();
            foreach (Appointment appointment in appointments)
            {
                try
                {
                    if (Object.Equals(appointment.ID, Guid.Empty))
                    {
                        // New appointments get the ID returned by CreateAppointment, so the
                        // returned list carries their stored IDs.
                        appointment.ID = AppointmentBO.CreateAppointment(appointment);
                    }
                    else
                    {
                        AppointmentBO.UpdateAppointment(appointment);
                    }
                    savedAppointments.Add(appointment);
                }
                catch (Exception exc)
                {
                    _log.Error("Произошла ошибка при сохранении данных по мероприятию.", exc);
                    throw new Exception("Произошла ошибка при обновлении данных по мероприятию.", exc);
                }
            }

            return savedAppointments;
        }
        /// <summary>
        /// Возвращает адрес помещения суда
        /// </summary>
        /// <param name="cmi"></param>
        /// <returns></returns>
        private string GetCourtRoomAddress(CourtMessageInfo cmi)
        {
            string courtName = cmi.CourtName;
            //если асс
            if (!string.IsNullOrEmpty(courtName) && ((courtName.ToLower() == "аас") || (courtName.ToLower() == "аппеляционный арбитражный суд")))
            {
                StringBuilder str = new StringBuilder();
                str.Append(courtName);
                if (!string.IsNullOrEmpty(cmi.RoomNumber))
                {
                    str.Append(", ")
                        .Append(cmi.RoomNumber);
                }
                return str.ToString();
            }
            //иначе возвращается номер кабинета
            return cmi.RoomNumber;           
        }
        /// <summary>
        /// Получение адреса суда
        /// </summary>
        /// <param name="courtName"></param>
        /// <returns></returns>
        private string GetAddress(string courtName)
        {
            ContactType ct = ContactType.Court;
            var dsContact = ContactBO.GetContactByNameByType(courtName, ct);
            // The retry runs only when the first lookup returns null, and Replace changes every
            // occurrence of "АС" in the name.
            if (dsContact == null && courtName.Contains("АС"))
            {
                //временный хак
                dsContact = ContactBO.GetContactByNameByType(courtName.Replace("АС", "Арбитражный Суд"), ct);
            }
            // Only the first contact row is used, formatted in the short address form; no result
            // or no rows gives an empty string.
            if (dsContact != null && dsContact.Contact.Count > 0)
            {
                var contact = dsContact.Contact[0];
                string post_index = contact.post_index;
                string region = contact.region1;
                string city = contact.city;
                string address = contact.a_address;
                //адрес берем не полный
                return OBVEVO.Common.StringUtils.Address(post_index, region, city, address, StringUtils.AddressForm.Cut);
            }
            else return string.Empty;
        }

    }
}
