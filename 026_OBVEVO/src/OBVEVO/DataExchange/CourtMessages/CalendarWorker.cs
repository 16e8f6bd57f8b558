/*
 * Turns case-book documents into court hearing messages, then into calendar appointments for one
 * procedure, and writes those to the database. GetCourtMessageInfos keeps only documents that have
 * a hearing date. GetAvailableAppointments matches each message against already-loaded
 * appointments by a procedure-and-minute key: it creates appointments for new keys and only fills
 * gaps in appointments that already exist. Court addresses are looked up once per court name
 * within a single call. SaveAppointmentsToDB is the final step, inserting appointments whose ID is
 * still empty and updating the rest.
 */
using GARTARO.Domain;
using log4net;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using static OBVEVO.Data.DBCommon;
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Text;

namespace OBVEVO.DataExchange.CourtMessages
{
    /// <summary> Для работы с мероприятиями. </summary>
    public class CalendarWorker
    {
        /// <summary> Список данных из картотеки. </summary>
        /// <param name="DataExchangeInfo"> Коллекция обмена с картотекой. </param>
        /// <returns> Список информации о сообщениях загруженных из картотеки. </returns>
        public IEnumerable<CourtMessageInfo> GetCourtMessageInfos(IEnumerable<CaseBookInfo> DataExchangeInfo)
        {
            List<CourtMessageInfo> courtMessageInfos = new List<CourtMessageInfo>();
            List<CaseBookInfo> data = null;

            if (DataExchangeInfo != null)
            {
                // Sorting by document date before filtering means messages come out in document
                // order. In GetAvailableAppointments the first message for a given hearing time
                // creates the appointment, so the earliest document's room and link win.
                data = DataExchangeInfo.OrderBy(x => x.Date).Where(x => x.HearingDate.HasValue).ToList();
            }
            else
            {
                data = new List<CaseBookInfo>();
            }

            foreach (CaseBookInfo caseBookInfo in data)
            {
                string roomNumber = string.Empty;
                //- если в месте проведения заседания только номер аудитории
                int n = 0;
                // A bare integer such as "12" becomes "12 кабинет". Text like "зал 3", or a null
                // place, fails the parse and is passed through unchanged, so RoomNumber can be
                // null.
                bool isRoomNumberOnly = int.TryParse(caseBookInfo.HearingPlace, out n);
                //- не должно быть только цифры
                if (isRoomNumberOnly)
                {
                    roomNumber = string.Format("{0} кабинет", caseBookInfo.HearingPlace);
                }
                else
                {
                    roomNumber = caseBookInfo.HearingPlace;
                }

                // HearingDate.Value cannot throw here because documents without a hearing date
                // were filtered out above.
                CourtMessageInfo courtMessageInfo = new CourtMessageInfo()
                {
                    Date = caseBookInfo.HearingDate.Value,
                    CaseBookId = caseBookInfo.Id,
                    CourtName = caseBookInfo.Court,
                    RoomNumber = roomNumber,
                    FileName = caseBookInfo.FilePath
                };

                courtMessageInfos.Add(courtMessageInfo);
            }

            return courtMessageInfos;
        }

        /// <summary> Статус мероприятии полученных из картотеки. </summary>
        /// <param name="courtMessages"> Мероприяти из картотеки. </param>
        /// <param name="existAppointments"> Мероприятии, которые были загружены из картотеки ранее. </param>
        /// <param name="procInfo"> Процедура электронного обмена с картотекой дел. </param>
        /// <param name="user"> Текущей пользователь. </param>
        /// <returns> Мероприятия, которые необходимо сохранить. </returns>
        /// <remarks> Определяет, какие из мероприятий полученных из картотеки, нужно реально сохранить. </remarks>
        public List<Appointment> GetAvailableAppointments(IEnumerable<CourtMessageInfo> courtMessages,
             IEnumerable<Appointment> existAppointments, DataTransferProcedureInfo procInfo, User user)
        {
            // Existing appointments are indexed by the same key built for new ones. When two
            // existing appointments share a key, the first one is kept. ManProcID.Value throws if
            // an existing appointment has no procedure ID.
            var mappedAppointments = new Dictionary<string, Appointment>();
            foreach (Appointment appoint in existAppointments)
            {
                string key = GetKey(appoint.ManProcID.Value, appoint.AppointmentDate);
                if (!mappedAppointments.ContainsKey(key))
                {
                    mappedAppointments.Add(key, appoint);
                }
            }

            var availableAppointments = new List<Appointment>();

            var courtAddresses = new Dictionary<string, string>();

            // The debtor is loaded once per call. If no row is found, the title carries an empty
            // name and the description helper receives a null row.
            var deptorDs = DeptorBO.GetById(procInfo.DebtorInfo.ID);
            var deptorRow = deptorDs.Deptor.Count > 0 ? deptorDs.Deptor.First() : null;
            string debtorName = string.Empty;
            if (deptorRow != null)
                debtorName = DeptorBO.GetShortDebtorName(deptorRow);

            foreach (CourtMessageInfo courtMessage in courtMessages)
            {
                // The title depends only on the debtor, so every appointment created in this call
                // gets the same title.
                string Title = string.Format("Суд: {0}", debtorName);

                //- пока у всех events время 00:00
                DateTime startTimeAppoint = courtMessage.Date;

                // The key uses the current procedure's ID, so only existing appointments of this
                // procedure at the same minute count as duplicates.
                string containerKey = GetKey(procInfo.ManProcID, startTimeAppoint);
                if (!mappedAppointments.ContainsKey(containerKey))
                {
                    // An empty ID marks the appointment as new, which makes SaveAppointmentsToDB
                    // insert it rather than update it.
                    var appointment = new Appointment()
                    {
                        ID = Guid.Empty,
                        AppointmentDate = startTimeAppoint,
                        ShortDescription = Title,
                        Type = 19,//- Прочие мероприятия || Судебное заседание
                        ManProcID = procInfo.ManProcID,
                        RefID = courtMessage.CaseBookId,
                        DebtorID = procInfo.DebtorInfo.ID,
                        IsUnread = true
                    };

                    if (!string.IsNullOrEmpty(courtMessage.FileName))
                    {
                        // The link stays empty when the procedure ID, the document ID or the file
                        // name is empty.
                        appointment.Url = GetCasebookExportDocumentUrl(procInfo.CaseBookProcedureId, courtMessage.CaseBookId, courtMessage.FileName);
                    }

                    appointment.HearingPlace = CorrectHearingPlace(courtMessage);
                    appointment.Description = AppointmentBO.DescriptionHelper.GetDefaultDescription(appointment, deptorRow);
                    appointment.AssigneeId = user.Id;
                    appointment.AuthorID = user.Id;
                    appointment.TaskStatus = (int)AppointmentTaskStatusEnum.Open;
                    appointment.Histories = TaskHistoryHelper.CreateHistoryItem(user);
                    // The courtAddresses dictionary is shared across the whole loop, so each
                    // distinct court name triggers at most one contact lookup per call.
                    SetAppointContact(appointment, courtMessage.CourtName, courtAddresses);

                    availableAppointments.Add(appointment);
                    // Registering the new appointment under its key makes later messages for the
                    // same minute merge into it instead of creating a duplicate.
                    mappedAppointments.Add(containerKey, appointment);
                }
                else
                {
                    // Matched appointments are changed in place but not added to the result. This
                    // applies both to previously loaded ones and to ones created earlier in this
                    // loop, which are already in the list.
                    var appointment = mappedAppointments[containerKey];
                    // A link is set only when the appointment has none, so an existing link is
                    // never replaced.
                    if (string.IsNullOrEmpty(appointment.Url) && !string.IsNullOrEmpty(courtMessage.FileName))
                    {
                        appointment.Url = GetCasebookExportDocumentUrl(procInfo.CaseBookProcedureId, courtMessage.CaseBookId, courtMessage.FileName);
                    }

                    // The address is reassigned whenever a court name is present. An empty lookup
                    // result therefore overwrites any address the appointment already had.
                    SetAppointContact(appointment, courtMessage.CourtName, courtAddresses);
                    // The hearing place and description are rebuilt only when the place was empty
                    // and the message actually carries a room.
                    if (string.IsNullOrEmpty(appointment.HearingPlace) && !string.IsNullOrEmpty(courtMessage.RoomNumber))
                    {
                        appointment.HearingPlace = CorrectHearingPlace(courtMessage);
                        appointment.Description = AppointmentBO.DescriptionHelper.GetDefaultDescription(appointment, deptorRow);
                    }
                }
            }

            return availableAppointments;
        }

        /// <summary>
        /// Sets the appointment address from the per-call cache, filling the cache on first use of
        /// a court name. It does nothing for an empty court name.
        /// </summary>
        private void SetAppointContact(Appointment appointment, string courtName, Dictionary<string, string> courtAddresses)
        {
            if (string.IsNullOrEmpty(courtName))
                return;

            string address = string.Empty;

            if (!courtAddresses.ContainsKey(courtName))
            {
                address = GetCourtAddressWithRoomNumber(courtName);
                courtAddresses.Add(courtName, address);
            }
            else
            {
                address = courtAddresses[courtName];
            }

            appointment.Address = address;
        }

        /// <summary>
        /// Построить уникальный ключ для словаря.
        /// </summary>
        /// <param name="manProcId">Идентификатор процедуры.</param>
        /// <param name="date">Дата проведения.</param>
        /// <returns>Уникальный ключ для словаря.</returns>
        private string GetKey(Guid manProcId, DateTime date)
        {
            // Seconds and milliseconds are dropped from the key, so hearings at 10:30:15 and
            // 10:30:45 of the same day and procedure share one key.
            return string.Format("{0}_{1}", manProcId, date.ToString("dd.MM.yyyy HH:mm"));
        }

        /// <summary>
        /// Создание ссылки для скачивания документа.
        /// </summary>
        /// <param name="procedureId">Уникальный идентификатор процедуры.</param>
        /// <param name="caseBookDocId">Уникальный идентфикатор документа из картотеки.</param>
        /// <param name="fileName">Имя файла.</param>
        /// <returns>Ссылка.</returns>
        private string GetCasebookExportDocumentUrl(Guid procedureId,
                                                    Guid caseBookDocId,
                                                    string fileName)
        {
            // Any empty part makes the result an empty string rather than a broken link.
            if (procedureId == Guid.Empty)
                return string.Empty;

            if (caseBookDocId == Guid.Empty)
                return string.Empty;

            if (string.IsNullOrEmpty(fileName))
                return string.Empty;

            // Trailing slashes are trimmed so the joined path never contains "//".
            string targetUrl = Settings.Instance.ALinkArbitr.TrimEnd(new char[] { '/' });
            // The file name is inserted as given, without URL encoding.
            return string.Format("{0}/Document/Pdf/{1}/{2}/{3}?isAddStamp=True", targetUrl, procedureId, caseBookDocId, fileName);
        }

        /// <summary>
        /// Сохранить мероприятия в базу данных.
        /// </summary>
        /// <param name="appointments">Мероприятия.</param>
        /// <returns>Мероприятия с обновлёнными идентификаторами.</returns>
        public IEnumerable<Appointment> SaveAppointmentsToDB(IEnumerable<Appointment> appointments)
        {
            var result = new List<Appointment>();
            foreach (var a in appointments)
            {
                try
                {
                    // An empty ID means insert, and the ID returned by the insert is written back
                    // onto the object. Any other ID means update.
                    if (a.ID == Guid.Empty)
                        a.ID = AppointmentBO.CreateAppointment(a);
                    else
                        AppointmentBO.UpdateAppointment(a);
                    result.Add(a);
                }
                catch (Exception ex)
                {
                    oLog.Error("Произошла ошибка при сохранении данных по мероприятию.", ex);
                    // The first failure stops the loop after logging. Appointments saved before it
                    // stay saved, and the caller receives a wrapped exception instead of a partial
                    // list.
                    throw new Exception("Произошла ошибка при обновлении данных по мероприятию.", ex);
                }
            }
            return result;
        }

        /// <summary> Как должно отображаться место проведения  для события. </summary>
        /// <param name="courtMessageInfo"> Мероприятие. </param>
        /// <returns> Склеенный адрес. </returns>
        private string CorrectHearingPlace(CourtMessageInfo courtMessageInfo)
        {
            string courtName = courtMessageInfo.CourtName;

            //- дополним ААС номером кабинета (мне неизвестна номенклатура кабинетов других судов)
            if (!string.IsNullOrEmpty(courtName) && 
                    (courtName.ToLower() == "аас" || 
                     courtName.ToLower() == "аппеляционный арбитражный суд"))
            {
                //- в новой версии из картотеки стал приходить номер кабинета
                StringBuilder hearingPlace = new StringBuilder();
                hearingPlace.Append(courtName);

                // For these courts the result is the court name alone, or "court name, room" when
                // a room is known.
                if (!string.IsNullOrEmpty(courtMessageInfo.RoomNumber))
                {
                    hearingPlace.Append(", ");
                    hearingPlace.Append(courtMessageInfo.RoomNumber);
                }

                return hearingPlace.ToString();
            }
            else
            {
                // For every other court only the room text is used, which may be empty or null.
                return courtMessageInfo.RoomNumber;
            }
        }

        /// <summary> Получение адреса суда. </summary>
        /// <param name="courtName"> Название суда. </param>
        /// <returns> Адрес. </returns>
        private string GetCourtAddressWithRoomNumber(string courtName)
        {
            // получение арбитражного суда
            ContactDS contactDS = ContactBO.GetContactByNameByType(courtName, ContactType.Court);

            // The fallback runs only when the first lookup returned null. It replaces every
            // case-sensitive occurrence of "АС" in the name, not just the first.
            if (contactDS == null && courtName.Contains("АС"))
            {
                string fullCourtName = courtName.Replace("АС", "Арбитражный Суд");
                contactDS = ContactBO.GetContactByNameByType(fullCourtName, ContactType.Court);
            }

            string address = string.Empty;

            // Only the first matching contact row is used. When nothing matches, the result is an
            // empty string.
            if (contactDS != null && contactDS.Contact.Count > 0)
            {
                var contactRow = contactDS.Contact[0];

                string postIndex = contactRow.post_index;
                string region = contactRow.region1;
                string city = contactRow.city;
                string orig_address = contactRow.a_address;

                // Postal index, region, city and street address are combined by
                // StringUtils.Address in its Partial form.
                address = StringUtils.Address(postIndex, region, city, orig_address, StringUtils.AddressForm.Partial);
            }

            return address;
        }

        /// <summary> Логгирование. </summary>
        private static ILog oLog = LogManager.GetLogger(typeof(CalendarWorker));
    }
}
