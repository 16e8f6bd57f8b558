/*
 * Calls the Google Calendar events REST endpoints for one user's token file. Each public method
 * builds a URL under the configured calendars link, adjusts all-day dates with PrepareEventToSend,
 * sends through one of two GetGoogleApiResponse overloads, and undoes the adjustment on the
 * returned event with PrepareEventReceived. Those overloads require a stored token, refresh an
 * expired one and add the authorization header. On a BadResponseException they read the JSON error
 * to refresh and retry once, wait and retry on rate limits, or throw GQuotaLimitExceededException.
 * Public methods log failures, rethrow quota exceptions as they are and wrap the rest.
 */
using AuthErrorModels;
using Core.Errors;
using log4net;
using OBVEVO.Analytics.GoogleCalendarAPI.Auth;
using OBVEVO.Analytics.GoogleCalendarAPI.Models;
using OBVEVO.Common;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;

namespace OBVEVO.Analytics.GoogleCalendarAPI
{
    /// <summary>
    /// One instance serves one user's token file through _auth. The class takes no locks, and each
    /// retry wait blocks the calling thread with Thread.Sleep.
    /// </summary>
    public class GoogleCalendarClient
    {
        private readonly static ILog logger = LogManager.GetLogger(typeof(GoogleCalendarClient));

        /// <summary>
        /// This is the delay in milliseconds before each rate-limit retry. With up to three
        /// retries, one request can wait 3 × 10000 ms = 30 s before GQuotaLimitExceededException is
        /// thrown.
        /// </summary>
        private const int ErrorTimeout = 10000;

        /// <summary>
        /// One serializer instance is used for every request body and every response or error body
        /// of this client.
        /// </summary>
        private JavaScriptSerializer _jsSerialize;

        /// <summary>
        /// The link is read from Settings once, when the instance is created. Every URL is then
        /// built as _link/{calendarId}/events…, with the IDs inserted as given.
        /// </summary>
        private readonly string _link = Settings.Instance.GoogleCalendarLink + "/calendars";

        private readonly AuthServiceManual _auth;

        public GoogleCalendarClient(Guid userID)
        {
            this._jsSerialize = new JavaScriptSerializer();
            // Each user gets one token file: for a userID g the path is
            // GoogleCalendarAccessTokensFolder/accessToken_g.txt, with the Guid in its default
            // hyphenated form.
            var accessTokenFilename = Path.Combine(Settings.Instance.GoogleCalendarAccessTokensFolder, string.Format("accessToken_{0}.txt", userID));
            this._auth = new AuthServiceManual(accessTokenFilename);
        }

        #region Авторизация

        public bool IsAuthorized()
        {
            // Expiry is not checked here. Each request refreshes an expired token before it is
            // sent.
            return _auth.AccessTokenExists();
        }

        public void Logout()
        {
            // GetGoogleApiResponse also calls Logout when a token refresh, or the request retried
            // after a 401, throws.
            _auth.RevokeAccessToken();
        }

        public bool Login()
        {
            // Cancellation returns false without logging. Any other failure logs only its message,
            // not the exception, and also returns false, so callers never see an exception from
            // Login.
            try
            {
                _auth.Auth();
                return true;
            }
            catch (OperationCanceledException)
            {
                return false;
            }
            catch (Exception ex)
            {
                logger.Error(ex.Message);
                return false;
            }
        }

        #endregion

        #region Основные методы

        public GoogleEvent AddEvent(string calendarId, GoogleEventRequest newEvent, bool sendNotification = false)
        {
            // sendNotification is lowercased, so by default the URL ends in
            // events?sendNotifications=false.
            var apiMethod = string.Format("{0}/{1}/events?sendNotifications={2}", this._link, calendarId, sendNotification.ToString().ToLower());
            // This call sits outside the try, so a failure while preparing dates reaches the
            // caller without being logged or wrapped.
            PrepareEventToSend(newEvent);

            try
            {
                // The body is sent as a JSON POST. The reply is the server's copy of the event,
                // whose all-day end date PrepareEventReceived shifts back.
                var response = GetGoogleApiResponse(apiMethod, newEvent, "application/json");
                var responseEvent = _jsSerialize.Deserialize<GoogleEvent>(response);
                PrepareEventReceived(responseEvent);
                return responseEvent;
            }
            catch (BadResponseException ex)
            {
                var errorMessage = string.Format("Ошибка при добавлении события в Google календарь. Событие: {0} {1} - {2}. ID календаря: {3}. Ответ сервера: {4}.", 
                    newEvent.summary, newEvent.start.DateTimeRaw.ToString("dd.MM.yyyy HH:mm"), newEvent.end.DateTimeRaw.ToString("dd.MM.yyyy HH:mm"), calendarId, ex.ResponseText);
                logger.Error(errorMessage, ex);

                // For an HTTP 401 this throws a GoogleCalendarAPIException with the relink
                // message; otherwise it returns, and the generic wrap on the next line is thrown.
                // An exception thrown inside this catch is not handled by the catches below it.
                GetException(ex);

                throw new GoogleCalendarAPIException("Произошла ошибка при добавлении события в Google календарь.", ex);
            }
            catch (GQuotaLimitExceededException)
            {
                // This catch comes before catch (Exception), so quota exhaustion reaches the
                // caller as its own type instead of being wrapped.
                throw;
            }
            catch (Exception ex)
            {
                // This catch receives the "not authorized" exception, WebExceptions that carry no
                // response, and deserialization or date-parsing failures. All of them are rethrown
                // as a plain Exception.
                var errorMessage = string.Format("Ошибка при добавлении события в Google календарь. Событие: {0} {1} - {2}. ID календаря: {3}. Ошибка: \"{4}\".",
                    newEvent.summary, newEvent.start.DateTimeRaw.ToString("dd.MM.yyyy HH:mm"), newEvent.end.DateTimeRaw.ToString("dd.MM.yyyy HH:mm"), calendarId, ex.Message);
                logger.Error(errorMessage, ex);
                throw new Exception("Произошла ошибка при добавлении события в Google календарь.", ex);
            }
        }

        public GoogleEvent GetEvent(string calendarId, string eventId)
        {
            // This is a GET on one event. Unlike GetCalendarEventsList, no creator or
            // date-validity filter is applied, so whatever event the API returns is prepared and
            // returned.
            var apiMethod = string.Format("{0}/{1}/events/{2}", this._link, calendarId, eventId);

            try
            {
                var response = GetGoogleApiResponse(apiMethod);
                var gEvent = _jsSerialize.Deserialize<GoogleEvent>(response);
                PrepareEventReceived(gEvent);
                return gEvent;
            }
            catch (BadResponseException ex)
            {
                var errorMessage = string.Format("Ошибка при получении события из Google календаря (ID события: {0}, ID календаря: {1}). Ответ сервера: {2}.", eventId, calendarId, ex.ResponseText);
                logger.Error(errorMessage, ex);

                GetException(ex);

                throw new GoogleCalendarAPIException("Произошла ошибка при получении события из Google календаря.", ex);
            }
            catch (GQuotaLimitExceededException)
            {
                throw;
            }
            catch (Exception ex)
            {
                var errorMessage = string.Format("Ошибка при получении события из Google календаря (ID события: {0}, ID календаря: {1}). Ошибка: \"{2}\".", eventId, calendarId, ex.Message);
                logger.Error(errorMessage, ex);
                throw new Exception("Произошла ошибка при получении события из Google календаря.", ex);
            }
        }

        public GoogleEvent GetEventByICalUID(string calendarId, string iCalUID, bool showDeleted = false)
        {
            try
            {
                // Every page of the event list is fetched, one request per page, to find one
                // event, so the cost grows with the calendar. Only events kept by the list's
                // creator and date filters can be found, and deleted ones only when showDeleted is
                // true.
                var response = GetCalendarEventsList(calendarId, showDeleted);
                // Ordinal, case-sensitive match over all pages of this user's events. Returns null
                // when nothing matches. The list has already prepared each event's dates.
                var gEvent = response.FirstOrDefault(gev => string.Equals(gev.iCalUID, iCalUID));
                return gEvent;
            }
            catch (BadResponseException ex)
            {
                var errorMessage = string.Format("Ошибка при получении события из Google календаря по уникальному идентификатору (ICalUID: {0}, ID календаря: {1}). Ответ сервера: {2}.", iCalUID, calendarId, ex.ResponseText);
                logger.Error(errorMessage, ex);

                GetException(ex);

                throw new GoogleCalendarAPIException("Произошла ошибка при получении события из Google календаря по уникальному идентификатору.", ex);
            }
            catch (GQuotaLimitExceededException)
            {
                throw;
            }
            catch (Exception ex)
            {
                // GetCalendarEventsList logs and wraps its own failures, so such a failure is
                // logged a second time here and wrapped again.
                var errorMessage = string.Format("Ошибка при получении события из Google календаря по уникальному идентификатору (ICalUID: {0}, ID календаря: {1}). Ошибка: \"{2}\".", iCalUID, calendarId, ex.Message);
                logger.Error(errorMessage, ex);
                throw new Exception("Произошла ошибка при получении события из Google календаря по уникальному идентификатору.", ex);
            }
        }

        public void DeleteEvent(string calendarId, string eventId, bool sendNotification = false)
        {
            // sendNotification is formatted with bool.ToString, so the query carries True or
            // False.
            var apiMethod = string.Format("{0}/{1}/events/{2}?sendNotifications={3}",
                this._link, calendarId, eventId, sendNotification);

            try
            {
                // This uses the body-less overload with method DELETE, so no body or content type
                // is sent, and the response text is discarded.
                GetGoogleApiResponse(apiMethod, "DELETE");
            }
            catch (BadResponseException ex)
            {
                var errorMessage = string.Format("Ошибка при удалении события в Google календаре (ID события: {0}, ID календаря: {1}). Ответ сервера: {2}.", eventId, calendarId, ex.ResponseText);
                logger.Error(errorMessage, ex);

                GetException(ex);

                throw new GoogleCalendarAPIException("Произошла ошибка при удалении события в Google календаре.", ex);
            }
            catch (GQuotaLimitExceededException)
            {
                throw;
            }
            catch (Exception ex)
            {
                var errorMessage = string.Format("Ошибка при удалении события в Google календаре (ID события: {0}, ID календаря: {1}). Ошибка: \"{2}\".", eventId, calendarId, ex.Message);
                logger.Error(errorMessage, ex);
                throw new Exception("Произошла ошибка при удалении события в Google календаре.", ex);
            }
        }

        public GoogleEvent EditEvent(string calendarId, string eventId, GoogleEvent gEvent, bool sendNotification = false)
        {
            // Only these eight fields are copied into the request, so nothing else from gEvent
            // reaches the server.
            var gEventReq = new GoogleEventRequest
            {
                description = gEvent.description,
                end = gEvent.end,
                extendedProperties = gEvent.extendedProperties,
                iCalUID = gEvent.iCalUID,
                locked = gEvent.locked,
                reminders = gEvent.reminders,
                start = gEvent.start,
                summary = gEvent.summary
            };

            // gEventReq is typed as GoogleEventRequest, so this resolves to the overload below
            // rather than recursing.
            return EditEvent(calendarId, eventId, gEventReq, sendNotification);
        }

        public GoogleEvent EditEvent(string calendarId, string eventId, GoogleEventRequest newEvent, bool sendNotification = false)
        {
            // As in DeleteEvent, the flag is formatted as True or False.
            var apiMethod = string.Format("{0}/{1}/events/{2}?sendNotifications={3}",
                this._link, calendarId, eventId, sendNotification);
            PrepareEventToSend(newEvent);

            try
            {
                // The body-sending overload's POST default is overridden with PATCH.
                var response = GetGoogleApiResponse(apiMethod, newEvent, "application/json", "PATCH");
                var responseEvent = this._jsSerialize.Deserialize<GoogleEvent>(response);
                PrepareEventReceived(responseEvent);
                return responseEvent;
            }
            catch (BadResponseException ex)
            {
                var errorMessage = string.Format("Ошибка при редактировании события Google календаря (ID события: {0}, ID календаря: {1}). Ответ сервера: {2}.", eventId, calendarId, ex.ResponseText);
                logger.Error(errorMessage, ex);

                GetException(ex);

                throw new GoogleCalendarAPIException("Произошла ошибка во время редактирования события в Google календаре.", ex);
            }
            catch (GQuotaLimitExceededException)
            {
                throw;
            }
            catch (Exception ex)
            {
                var errorMessage = string.Format("Ошибка при редактировании события Google календаря (ID события: {0}, ID календаря: {1}). Ошибка: \"{2}\".", eventId, calendarId, ex.Message);
                logger.Error(errorMessage, ex);
                throw new Exception("Произошла ошибка во время редактирования события в Google календаре.", ex);
            }
        }

        public GoogleEvent ImportEvent(string calendarId, GoogleEventRequest gEvent)
        {
            // This POSTs to events/import without a sendNotifications parameter. Error messages
            // identify the event by its iCalUID rather than an event ID.
            var apiMethod = string.Format("{0}/{1}/events/import", this._link, calendarId);
            PrepareEventToSend(gEvent);

            try
            {
                var response = GetGoogleApiResponse(apiMethod, gEvent, "application/json");
                var responseEvent = this._jsSerialize.Deserialize<GoogleEvent>(response);
                PrepareEventReceived(responseEvent);
                return responseEvent;
            }
            catch (BadResponseException ex)
            {
                var errorMessage = string.Format("Ошибка при импорте события в Google календарь (ICalUID события: {0}, ID календаря: {1}). Ответ сервера: {2}", gEvent.iCalUID, calendarId, ex.ResponseText);
                logger.Error(errorMessage, ex);

                GetException(ex);

                throw new GoogleCalendarAPIException("Произошла ошибка во время импорта события в Google календарь.", ex);
            }
            catch (GQuotaLimitExceededException)
            {
                throw;
            }
            catch (Exception ex)
            {
                var errorMessage = string.Format("Ошибка при импорте события в Google календарь (ICalUID события: {0}, ID календаря: {1}). Ошибка: \"{2}\"", gEvent.iCalUID, calendarId, ex.Message);
                logger.Error(errorMessage, ex);
                throw new Exception("Произошла ошибка во время импорта события в Google календарь.", ex);
            }
        }

        /// <summary>
        /// Returns the same instance after PrepareEventReceived has adjusted it, so the adjustment
        /// can run inside a LINQ Select.
        /// </summary>
        private GoogleEvent ProcessEvent(GoogleEvent c)
        {
            this.PrepareEventReceived(c);
            return c;
        }

        /// <summary>
        /// Возвращает список событий Google календаря
        /// </summary>
        public GoogleEvent[] GetCalendarEventsList(string calendarId, bool showDeleted = false)
        {
            // showDeleted is formatted as True or False, while orderBy=updated and
            // singleEvents=true are fixed for every page.
            var apiMethod = string.Format("{0}/{1}/events?showDeleted={2}&orderBy=updated&singleEvents=true", this._link, calendarId, showDeleted);
            // An empty token means the first page, for which no pageToken parameter is appended.
            var pageToken = string.Empty;
            var items = new List<GoogleEvent>();

            try
            {
                ItemsContainer<GoogleEvent> gEventsResponse = null;

                do
                {
                    var requestMethod = string.Empty;

                    if (!string.IsNullOrEmpty(pageToken))
                    {
                        // The token is appended as is after the fixed query, for example
                        // …&singleEvents=true&pageToken=abc.
                        requestMethod = string.Format("{0}&pageToken={1}", apiMethod, pageToken);
                    }
                    else
                    {
                        requestMethod = apiMethod;
                    }

                    var response = GetGoogleApiResponse(requestMethod);
                    gEventsResponse = _jsSerialize.Deserialize<ItemsContainer<GoogleEvent>>(response);
                    // The token becomes null when the reply has no nextPageToken, and that ends
                    // the loop.
                    pageToken = gEventsResponse.nextPageToken;

                    // Only events that have a creator whose self flag is true are kept. The
                    // filtered array replaces items, and the loop condition below tests this
                    // filtered length.
                    gEventsResponse.items = gEventsResponse.items
                    .Where(gev => gev.creator != null && gev.creator.self)
                    .ToArray();

                    items.AddRange(gEventsResponse.items);
                }
                while (gEventsResponse.items.Length > 0 && pageToken != null);

                // Events whose start or end fails GoogleEventDate.IsValid are dropped, and the
                // rest are adjusted by ProcessEvent. Select is lazy, but ToArray runs it inside
                // the try, so a FormatException from date parsing is caught below and rethrown
                // wrapped.
                return items
                    .Where(gev => GoogleEventDate.IsValid(gev.start) && GoogleEventDate.IsValid(gev.end))
                    .Select(gev => ProcessEvent(gev))
                    .ToArray();
            }
            catch (BadResponseException ex)
            {
                var errorMessage = string.Format("Ошибка при получении списка событий Google календаря (ID календаря: {0}). Ответ сервера: {1}.", calendarId, ex.ResponseText);
                logger.Error(errorMessage, ex);

                GetException(ex);

                throw new GoogleCalendarAPIException("Произошла ошибка во время получения событий Google календаря.", ex);
            }
            catch (GQuotaLimitExceededException)
            {
                throw;
            }
            catch (Exception ex)
            {
                var errorMessage = string.Format("Ошибка при получении списка событий Google календаря (ID календаря: {0}). Ошибка: \"{1}\".", calendarId, ex.Message);
                logger.Error(errorMessage, ex);
                throw new Exception("Произошла ошибка во время получения событий Google календаря.", ex);
            }
        }

        #endregion

        #region Вспомогательные методы

        #region Запросы

        /// <summary>
        /// Запрос к Google API с получением ответа
        /// </summary>
        private string GetGoogleApiResponse(string apiMethod, string method = "GET", int iteration = 0)
        {
            // A token must exist first. Otherwise a plain Exception is thrown, which the public
            // methods log and wrap as a generic failure.
            if (!_auth.AccessTokenExists())
            {
                throw new Exception("Не авторизован");
            }

            // The token is refreshed before the request is built, so AddAuthorisationHeader reads
            // the new token. A failing refresh at this point is not caught in this method.
            if (_auth.AccessTokenIsExpired())
            {
                _auth.RefreshAccessToken();
            }

            // A new HttpWebRequest is created on every call, including each recursive retry,
            // because a request object can be sent only once.
            var request = CreateRequest(apiMethod);
            AddAuthorisationHeader(request);
            request.Method = method;

            try
            {
                return GetResponse(request);
            }
            catch (BadResponseException ex)
            {
                // This is null when the body is not JSON, lacks an error, has an empty message or
                // was cut short by GetResponse. In that case every check below is false and the
                // original exception is rethrown.
                var error = TryParseErrorObject(ex.ResponseText);

                // iteration counts all retries of this request across every branch. A 401
                // authError is refreshed and retried only while iteration is 0. For example, a
                // rate-limit retry (iteration 1) followed by a 401 rethrows instead of refreshing.
                if (CheckAccessInvalid(error) && iteration == 0)
                {
                    // Any exception from the refresh or from the retried request lands here. The
                    // token is revoked via Logout, and execution falls through to the final throw,
                    // which rethrows the first 401 response.
                    try
                    {
                        _auth.RefreshAccessToken();

                        iteration++;
                        return GetGoogleApiResponse(apiMethod, method, iteration);
                    }
                    catch (Exception)
                    {
                        Logout();
                    }
                }
                else if (CheckOtherLimitsExceeded(error))
                {
                    // Failures at iteration 0, 1 and 2 each sleep 10 s and retry, and a failure at
                    // iteration 3 throws. That allows at most four attempts and 30 s of waiting,
                    // and an earlier auth retry uses up one of them.
                    if (iteration < 3)
                    {
                        Thread.Sleep(GoogleCalendarClient.ErrorTimeout);
                        iteration++;
                        return GetGoogleApiResponse(apiMethod, method, iteration);
                    }

                    var errorMessage = GetQuotaLimitExceededMessage();
                    logger.ErrorFormat("{0}, Ответ сервера: {1}", errorMessage, ex.ResponseText);
                    throw new GQuotaLimitExceededException(errorMessage, ex);
                }
                else if (CheckUserLimitsExceeded(error))
                {
                    // The per-user limit gets the same retry count, delay and final exception as
                    // the general rate limit above.
                    if (iteration < 3)
                    {
                        Thread.Sleep(GoogleCalendarClient.ErrorTimeout);
                        iteration++;
                        return GetGoogleApiResponse(apiMethod, method, iteration);
                    }

                    var errorMessage = GetQuotaLimitExceededMessage();
                    logger.ErrorFormat("{0}, Ответ сервера: {1}", errorMessage, ex.ResponseText);
                    throw new GQuotaLimitExceededException(errorMessage, ex);
                }
                else if (CheckNumberEventsExceeded(error))
                {
                    // quotaExceeded is not retried; it is thrown at once with the message about
                    // too many events in the calendar.
                    var errorMessage = GetNumberEventsExceededMessage();
                    logger.ErrorFormat("{0}, Ответ сервера: {1}", errorMessage, ex.ResponseText);
                    throw new GQuotaLimitExceededException(errorMessage, ex);
                }

                // Any other error, including a second authError after a refresh, reaches the
                // caller as the original BadResponseException.
                throw;
            }
        }

        /// <summary>
        /// Запрос к Google API с отправкой данных (объект) и получением ответа
        /// </summary>
        private string GetGoogleApiResponse(string apiMethod, object sendObj, string contentType, string method = "POST", int iteration = 0)
        {
            // The token checks, retry rules and iteration counting are the same as in the
            // body-less overload. Only the request setup differs.
            if (!_auth.AccessTokenExists())
            {
                throw new Exception("Не авторизован");
            }

            if (_auth.AccessTokenIsExpired())
            {
                _auth.RefreshAccessToken();
            }

            var request = CreateRequest(apiMethod);
            AddAuthorisationHeader(request);
            // Headers are added before WriteData because HttpWebRequest rejects header changes
            // once GetRequestStream has been called. The body is written, and sendObj serialized
            // again, on every attempt.
            WriteData(request, sendObj, contentType, method);

            try
            {
                return GetResponse(request);
            }
            catch (BadResponseException ex)
            {
                var error = TryParseErrorObject(ex.ResponseText);

                if (CheckAccessInvalid(error) && iteration == 0)
                {
                    try
                    {
                        _auth.RefreshAccessToken();

                        iteration++;
                        // sendObj is passed on unchanged, so PrepareEventToSend is not applied
                        // again on a retry.
                        return GetGoogleApiResponse(apiMethod, sendObj, contentType, method, iteration);
                    }
                    catch (Exception)
                    {
                        Logout();
                    }
                }
                else if (CheckOtherLimitsExceeded(error))
                {
                    if (iteration < 3)
                    {
                        Thread.Sleep(ErrorTimeout);
                        iteration++;
                        return GetGoogleApiResponse(apiMethod, sendObj, contentType, method, iteration);
                    }

                    var errorMessage = GetQuotaLimitExceededMessage();
                    logger.ErrorFormat("{0}, Ответ сервера: {1}", errorMessage, ex.ResponseText);
                    throw new GQuotaLimitExceededException(errorMessage, ex);
                }
                else if (CheckUserLimitsExceeded(error))
                {
                    if (iteration < 3)
                    {
                        Thread.Sleep(ErrorTimeout);
                        iteration++;
                        return GetGoogleApiResponse(apiMethod, sendObj, contentType, method, iteration);
                    }

                    var errorMessage = GetQuotaLimitExceededMessage();
                    logger.ErrorFormat("{0}, Ответ сервера: {1}", errorMessage, ex.ResponseText);
                    throw new GQuotaLimitExceededException(errorMessage, ex);
                }
                else if (CheckNumberEventsExceeded(error))
                {
                    var errorMessage = GetNumberEventsExceededMessage();
                    logger.ErrorFormat("{0}, Ответ сервера: {1}", errorMessage, ex.ResponseText);
                    throw new GQuotaLimitExceededException(errorMessage, ex);
                }

                throw;
            }
        }

        #endregion

        #region Работа событиями
        /// <summary>
        /// Подготовка полей события Google перед отправкой
        /// </summary>
        private void PrepareEventToSend(GoogleEventRequest gEvent)
        {
            // This is the all-day branch, where both date strings are set. For example, an event
            // from 10.03 to 12.03 inclusive is sent with end 13.03. The shift is skipped only when
            // start and end are Equal by object.Equals.
            if (!string.IsNullOrEmpty(gEvent.start.date) && !string.IsNullOrEmpty(gEvent.end.date))
            {
                // Если событие на целый день или несколько полных дней
                if (false == object.Equals(gEvent.start, gEvent.end))
                {
                    // Дата окончания полного дня меняется на +1 день
                    var newEnd = gEvent.end.DateTimeRaw.AddDays(1);
                    gEvent.end.DateTimeRaw = newEnd;
                }
            }
            else
            {
                // Установка полю dateTime Google события значения из поля date
                SetDateTimeRaw(gEvent.start);
                // SetDateTimeRaw changes only a side whose date is non-empty. If both date strings
                // are empty, these two calls do nothing.
                SetDateTimeRaw(gEvent.end);

                // Отключает useDefault объекта напоминаний, если заданы
                // переопределения (overrides)
                if (gEvent.reminders != null && gEvent.reminders.useDefault == true
                    && gEvent.reminders.overrides != null && gEvent.reminders.overrides.Length > 0)
                {
                    // This reminder fix-up runs only in this non-all-day branch, so all-day events
                    // are sent with their reminders as given.
                    gEvent.reminders.useDefault = false;
                }
            }
        }

        /// <summary>
        /// Подготовка полей события Google перед приёмом
        /// </summary>
        private void PrepareEventReceived(GoogleEvent gEvent)
        {
            // Both sides are re-parsed first, so malformed date strings fail here with a logged
            // message before any shift is made.
            RefreshDateTimeRaw(gEvent.start);
            RefreshDateTimeRaw(gEvent.end);

            // Если полные дни, то уменьшаем date-Time на 1 день, чтобы дни 
            // стали как и прежде (такие, какие в google calendar)
            if (!string.IsNullOrEmpty(gEvent.start.date)
                && !string.IsNullOrEmpty(gEvent.end.date)
                && false == string.Equals(gEvent.start.date, gEvent.end.date))
            {
                // This is the reverse of the send shift: a returned end date of 13.03 becomes
                // 12.03. The test compares the date strings, so an all-day event whose start and
                // end dates are equal is left unchanged.
                try
                {
                    // Если дни полные и не равны друг другу
                    var newEnd = gEvent.end.DateTimeRaw.AddDays(-1);
                    gEvent.end.DateTimeRaw = newEnd;
                }
                catch (FormatException ex)
                {
                    var errorMessage = string.Format("Синхронизация с Google календарём: ошибка приведения строки к типу дата. (date: {0}, dateTime: {1}",
                        gEvent.end.date, gEvent.end.dateTime);
                    logger.Error(errorMessage, ex);
                    // The exception is rethrown after logging, and the public methods then wrap it
                    // as a generic failure.
                    throw;
                }
            }
        }

        /// <summary>
        /// Приведение объекта даты(и времени) события Google в формат dateTime
        /// </summary>
        private void SetDateTimeRaw(GoogleEventDate gEventDate)
        {
            // dateTime is filled from the parsed DateTimeRaw only when date is set. The string
            // format comes from GoogleEventDate.GetDateTimeString.
            if (!string.IsNullOrEmpty(gEventDate.date))
            {
                var dateTimeStr = GoogleEventDate.GetDateTimeString(gEventDate.DateTimeRaw);
                gEventDate.dateTime = dateTimeStr;
            }
        }

        private void RefreshDateTimeRaw(GoogleEventDate gEventDate)
        {
            try
            {
                // The getter parses the stored strings and can throw FormatException, and the
                // setter writes the parsed value back through GoogleEventDate's own logic.
                gEventDate.DateTimeRaw = gEventDate.DateTimeRaw;
            }
            catch (FormatException ex)
            {
                var errorMessage = string.Format("Синхронизация с Google календарём: ошибка приведения строки к типу дата. (date: {0}, dateTime: {1}",
                    gEventDate.date, gEventDate.dateTime);
                logger.Error(errorMessage, ex);
                throw;
            }
        }
        #endregion

        #region Работа с запросами к Google Api

        private HttpWebRequest CreateRequest(string link)
        {
            // The cast requires an http or https URL. Other schemes produce a different WebRequest
            // type, and the cast throws InvalidCastException.
            return (HttpWebRequest)WebRequest.Create(link);
        }

        private void WriteData(HttpWebRequest webRequest, object sendObj, string contentType = null, string method = "POST")
        {
            // The property names of sendObj become the JSON keys exactly as they are written.
            var stringData = _jsSerialize.Serialize(sendObj);

            WriteData(webRequest, stringData, contentType, method);
        }

        private void WriteData(HttpWebRequest webRequest, string stringData, string contentType = null, string method = "POST")
        {
            var bytes = Encoding.UTF8.GetBytes(stringData);
            WriteData(webRequest, bytes, contentType, method);
        }

        private void WriteData(HttpWebRequest webRequest, byte[] data, string contentType = null, string method = "POST")
        {
            webRequest.AllowWriteStreamBuffering = true;
            webRequest.Method = method;
            // Form encoding is the fallback only when contentType is null or empty. Every caller
            // in this class passes application/json.
            webRequest.ContentType = !String.IsNullOrEmpty(contentType) ? contentType : "application/x-www-form-urlencoded";
            // The length must count bytes, not characters. For example, a summary of six Cyrillic
            // letters is 6 characters but 12 UTF-8 bytes.
            webRequest.ContentLength = data.Length;

            // Getting the request stream fixes the method, headers and length, so all of them must
            // be set above this line.
            using (var stream = webRequest.GetRequestStream())
            {
                stream.Write(data, 0, data.Length);
                stream.Flush();
                stream.Close();
            }
        }

        private void AddAuthorisationHeader(HttpWebRequest webRequest)
        {
            // _auth.AccessToken is read at call time, after any refresh the caller has already
            // done.
            var authorisationValue = string.Format("{0} {1}", this._auth.AccessToken.token_type, this._auth.AccessToken.access_token);
            webRequest.Headers.Add("authorization", authorisationValue);
        }

        private string GetResponse(HttpWebRequest webRequest)
        {
            var responseText = string.Empty;
            HttpStatusCode code;

            HttpWebResponse webResponse = null;
            try
            {
                // HttpWebRequest.GetResponse throws WebException for error statuses, and the catch
                // below turns those into BadResponseException.
                webResponse = (HttpWebResponse)webRequest.GetResponse();

                responseText = GetResponse(webResponse, out code);
            }
            catch (WebException ex)
            {
                // When there is no response at all, such as a connection failure or a timeout, the
                // raw WebException is rethrown. It then bypasses the retry logic in
                // GetGoogleApiResponse, which catches only BadResponseException.
                if (ex.Response == null)
                {
                    throw;
                }

                var errorResponse = (ex.Response as HttpWebResponse);
                if (errorResponse == null)
                {
                    throw;
                }

                // The error body and status are read and the response is disposed before the
                // BadResponseException carrying both is raised.
                responseText = GetResponse(errorResponse, out code);
                throw new BadResponseException("Произошла ошибка при обращении к Google API", ex, code, responseText);
            }

            return responseText;
        }

        #endregion

        #region Анализ исключений Google

        private bool CheckAccessInvalid(ErrorResponse error)
        {
            if (error == null)
            {
                return false;
            }

            var code = (int)HttpStatusCode.Unauthorized;
            // All three conditions must hold: a non-empty errors list, reason authError on the
            // first entry, and 401 as the code inside the JSON body rather than the HTTP status.
            if (error.errors != null && error.errors.Length > 0
                && error.errors[0].reason == "authError"
                && error.code == code)
            {
                return true;
            }

            return false;
        }

        private bool CheckOtherLimitsExceeded(ErrorResponse error)
        {
            if (error == null)
            {
                return false;
            }

            var code = (int)HttpStatusCode.Forbidden;
            // rateLimitExceeded matches with a body code of either 403 or 429.
            // userRateLimitExceeded is checked separately and matches only with 403.
            var codeBadGateway = 429;

            if (error.errors != null && error.errors.Length > 0
                && error.errors[0].reason == "rateLimitExceeded"
                && (error.code == code || error.code == codeBadGateway))
            {
                return true;
            }

            return false;
        }

        private bool CheckUserLimitsExceeded(ErrorResponse error)
        {
            if (error == null)
            {
                return false;
            }

            var code = (int)HttpStatusCode.Forbidden;
            if (error.errors != null && error.errors.Length > 0
                && error.errors[0].reason == "userRateLimitExceeded"
                && error.code == code)
            {
                return true;
            }

            return false;
        }

        private bool CheckNumberEventsExceeded(ErrorResponse error)
        {
            if (error == null)
            {
                return false;
            }

            var code = (int)HttpStatusCode.Forbidden;
            // quotaExceeded with code 403 selects the too-many-events message and is never
            // retried.
            if (error.errors != null && error.errors.Length > 0
                && error.errors[0].reason == "quotaExceeded"
                && error.code == code)
            {
                return true;
            }

            return false;
        }

        private ErrorResponse TryParseErrorObject(string serverAnswer)
        {
            try
            {
                // The JSON wrapper's error property holds the ErrorResponse that the Check methods
                // inspect.
                var responseErrorObject = _jsSerialize.Deserialize<ErrorState>(serverAnswer);
                if (responseErrorObject.error != null && !string.IsNullOrEmpty(responseErrorObject.error.message))
                {
                    return responseErrorObject.error;
                }
            }
            catch
            {
            }

            // Any parse failure, a missing error or an empty message yields null, and every Check
            // method treats null as false.
            return null;
        }

        private string GetQuotaLimitExceededMessage()
        {
            // These are user-facing texts: two sentences separated by a blank line. The final
            // Append leaves no trailing newline.
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Превышено максимальное количество запросов к Google календарю.");
            sb.AppendLine();
            sb.Append("Попробуйте запустить синхронизацию с Google календарём позже.");
            return sb.ToString();
        }

        private string GetNumberEventsExceededMessage()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Превышено максимальное количество событий в Google календаре.");
            sb.AppendLine();
            sb.Append("Попробуйте удалить лишние события, а потом повторите синхронизацию с Google календарём.");
            return sb.ToString();
        }

        private string GetAccessDeniedMessage()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Произошла ошибка авторизации.");
            sb.AppendLine();
            sb.Append("Для синхронизации с Google календарём, потребуется заново привязать календарь.");
            return sb.ToString();
        }

        private void GetException(BadResponseException ex)
        {
            // This compares the HTTP status carried by BadResponseException, not the code in the
            // body. For any status other than 401 it returns without throwing.
            if (ex.Code == HttpStatusCode.Unauthorized)
            {
                throw new GoogleCalendarAPIException(GetAccessDeniedMessage(), ex);
            }
        }

        private string GetResponse(HttpWebResponse webResponse, out HttpStatusCode code)
        {
            string responseText;

            // webResponse is disposed here, so the caller must not use it after this method
            // returns.
            using (webResponse)
            {
                using (var streamResponse = new StreamReader(webResponse.GetResponseStream()))
                {
                    code = webResponse.StatusCode;

                    // Only status 200 reads the full body. Any other status that reaches here
                    // reads at most 100 lines.
                    if (code == HttpStatusCode.OK)
                    {
                        responseText = streamResponse.ReadToEnd();
                    }
                    else
                    {
                        var sb = new StringBuilder();

                        // Lines are joined without separators and capped at 100. An error body
                        // longer than that is cut off, and TryParseErrorObject then returns null.
                        for (int i = 0; i < 100; i++)
                        {
                            var str = streamResponse.ReadLine();

                            if (str == null)
                            {
                                break;
                            }

                            sb.Append(str);
                        }

                        responseText = sb.ToString();
                    }
                }
            }
            return responseText;
        }
        #endregion

        #endregion
    }

    /// <summary>
    /// Every public event method rethrows this exception unwrapped, so callers can tell exhausted
    /// limits apart from other failures. Its message is the user-facing text built by the client.
    /// </summary>
    public class GQuotaLimitExceededException : Exception
    {
        public GQuotaLimitExceededException(string message, Exception ex)
            : base(message, ex)
        {
        }
    }
}
