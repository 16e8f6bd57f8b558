/*
 * Prepares a Fedresurs message inside a dialog that hosts a WebBrowser page and exposes itself to
 * the page's script as its external object. The page pulls JSON from GetMessageData, GetSettings
 * and GetCourtDocList. GetMessageData reads the first ManagerProcedure row plus the debtor,
 * manager and court contact rows, fills MessageData, and caches the procedure row that the
 * settings members later rely on. Requests to open property dialogs return a callback id at once,
 * run on the UI thread through a BackgroundWorker, and send their result back to
 * window.externalObj.success with that id. PublishMessageToFedresurs closes the dialog with OK and
 * CloseForm closes it with Cancel, so after OK the caller reads the edited message from
 * MessageData.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows;
using System.Windows.Forms;
using GARTARO.Data.CS.FedresursMessages.Interfaces;
using GARTARO.Data.CS.FedresursMessages.Model;
using GARTARO.Domain;
using GARTARO.NameDeclension.Core;
using Interop.Datamart;
using Interop.Elrolor.Controller;
using log4net;
using Newtonsoft.Json;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Data.BO.Deptor;
using OBVEVO.Data.ManagerProcedure.Controllers;
using OBVEVO.Domain;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.Efrsb;
using OBVEVO.Interop.Controllers;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Browsers;
using OBVEVO.WebForms.Helpers;
using OBVEVO.WebForms.Interfaces;
using OBVEVO.WebForms.Model;

namespace GARTARO.Data.CS.FedresursMessages;

/// <summary>
/// WebBrowser.ObjectForScripting accepts only COM-visible objects, so without this attribute the
/// assignment in the Load handler throws ArgumentException.
/// </summary>
[ComVisible(true)]
public class FormFedresursMessagePrepare : Form, IFedresursMessagePrepareExternal
{
    /// <summary>
    /// Flags the caller sets before showing the dialog; GetSettings serializes them for the page.
    /// </summary>
    public class FormFedresursMessagePrepareSetting
    {
        /// <summary>
        /// When true, a request from the page to open the procedure properties shows an info alert
        /// instead, and the page receives an empty result.
        /// </summary>
        public bool BlockOpenManagerProcedureAndShowAlert;

        /// <summary>
        /// The C# side only serializes this and the next flag; they take effect in the page.
        /// </summary>
        public bool HidePublishedCheckBox;

        public bool HideFedresursMessageNumber;
    }

    /// <summary>
    /// GetMessageData fills this, PublishMessageToFedresurs replaces its Message, and the caller
    /// reads it after the dialog returns OK.
    /// </summary>
    public MessageData MessageData = new MessageData();

    /// <summary>
    /// Keeps the all-false defaults unless the constructor receives a non-null settings object.
    /// </summary>
    public FormFedresursMessagePrepareSetting FormSettings = new FormFedresursMessagePrepareSetting();

    private static ILog _log = LogManager.GetLogger(typeof(FormFedresursMessagePrepare));

    private ManagerProcedureDS _manProcDS;

    /// <summary>
    /// Taken from the first procedure row at construction and passed to every bridge call and to
    /// the settings dialog.
    /// </summary>
    private readonly Guid _manProcId;

    /// <summary>
    /// Set only by GetMessageData, so it stays null until the page has asked for the message data.
    /// </summary>
    private ManagerProcedureDS.ManagerProcedureRow _manProcRow;

    private EfrsbMessageSettingsInfo _efrsbMessageSettingsInfo;

    /// <summary>
    /// The message number is appended to this prefix in OpenFedresursMessage.
    /// </summary>
    private readonly string _fedresursDetailLink = $"{OBVEVO.Common.Settings.Instance.FedresursLink}/MessageWindow.aspx?ID=";

    private ManagerProcedureDS.ManagerProcedureRow GetManProcRow => _manProcRow;

    /// <summary>
    /// Loads the settings lazily for the cached procedure row; later reads return the same object
    /// until UpdateEfrsbMessageSettingsInfo replaces it.
    /// </summary>
    private EfrsbMessageSettingsInfo GetEfrsbMessageSettingsInfo
    {
        get
        {
            if (_efrsbMessageSettingsInfo == null)
            {
                _efrsbMessageSettingsInfo = EfrsbMessageSettingsController.GetEfrsbMessageSettingsOrDefault(GetManProcRow);
            }

            return _efrsbMessageSettingsInfo;
        }
    }

    private IFedresursMessagePrepareBridge _bridge;

    /// <summary>
    /// manProcDS must hold at least one ManagerProcedure row; indexing [0] throws otherwise. A null
    /// formSettings keeps the default flags.
    /// </summary>
    public FormFedresursMessagePrepare(
        ManagerProcedureDS manProcDS,
        IFedresursMessagePrepareBridge bridge,
        FormFedresursMessagePrepareSetting formSettings = null)
    {
        InitializeComponent();
        _manProcDS = manProcDS;

        _manProcId = manProcDS.ManagerProcedure[0].manproc_id;
        _bridge = bridge;

        if (formSettings != null)
        {
            FormSettings = formSettings;
        }
    }

    /// <summary>
    /// Returns the procedure's court documents as JSON, with each PublishDate re-stamped as UTC.
    /// </summary>
    public string GetCourtDocList()
    {
        var data = new List<CourtDocInfo>();
        data = CourtDocumentsBO.GetCourtDocList(_manProcDS.ManagerProcedure[0].manproc_id, false);
        foreach (CourtDocInfo docInfo in data)
        {
            // The date and clock fields are copied unchanged and only Kind becomes Utc, with
            // sub-second parts dropped. Json.NET then writes a UTC marker instead of a local
            // offset, so 14:30:05.250 local is serialized as 14:30:05Z rather than being
            // converted.
            var oldDateTimeStr = docInfo.PublishDate;
            var dateTimeUtc = new DateTime(oldDateTimeStr.Year, oldDateTimeStr.Month, oldDateTimeStr.Day, oldDateTimeStr.Hour, oldDateTimeStr.Minute, oldDateTimeStr.Second, DateTimeKind.Utc);
            docInfo.PublishDate = dateTimeUtc;
        }

        return JsonConvert.SerializeObject(data);
    }

    public string GetSettings()
    {
        return JsonConvert.SerializeObject(FormSettings);
    }

    /// <summary>
    /// Builds the complete message model from the database rows, stores it in MessageData and
    /// returns it as JSON. The short procedure-type code selects how the debtor fields, the address
    /// and the opening text are formed.
    /// </summary>
    public string GetMessageData()
    {
        // Each [0] expects the lookup by id to return a row.
        var deptorRow = DeptorBO.GetById(_manProcDS.ManagerProcedure[0].deptor_id).Deptor[0];
        var managerRow = ManagerBO.GetById(_manProcDS.ManagerProcedure[0].manager_id).Manager[0];
        var manProcRow = _manProcDS.ManagerProcedure[0];
        // Caches the row for GetEfrsbMessageSettingsInfo and UpdateEfrsbMessageSettingsInfo, which
        // both need it.
        _manProcRow = manProcRow;
        var tempProcType = DBCommon.GetShortCurrentProcedureName(DBCommon.GetProcedureType(manProcRow.procedure_id));
        // A saved message JSON takes priority over the separate number and date columns.
        if (!manProcRow.Isfedresurs_message_jsonNull() && !string.IsNullOrEmpty(manProcRow.fedresurs_message_json))
        {
            try
            {
                // The stored value is a list, and only its first element's Message is used.
                // MessageType is always forced to "arbitralDecree".
                var mes = JsonConvert.DeserializeObject<List<MessageData>>(manProcRow.fedresurs_message_json)[0];
                MessageData.Message = new Model.Message
                {
                    EditedText = mes.Message.EditedText,
                    IsPublished = mes.Message.IsPublished,
                    MessageType = "arbitralDecree",
                    MessageNumber = mes.Message.MessageNumber,
                    PublishDate = mes.Message.PublishDate
                };
            }
            catch (Exception ex)
            {
                _log.ErrorFormat("Ошибка при получении списка сообщений ЕФРСБ: {0}", ex);
                MessageData.Message = new Model.Message
                {
                    MessageType = "arbitralDecree"
                };
            }
        }
        else
        {
            // Without a saved JSON, the message number comes from the fedresurs_number column.
            MessageData.Message = new Model.Message
            {
                EditedText = string.Empty,
                MessageType = "arbitralDecree",
                MessageNumber = manProcRow.Isfedresurs_numberNull() ? string.Empty : manProcRow.fedresurs_number
            };
            // The message counts as published exactly when a non-empty message number is stored.
            MessageData.Message.IsPublished = false;
            {
                if (!manProcRow.Isfedresurs_numberNull() && !string.IsNullOrEmpty(manProcRow.fedresurs_number))
                {
                    MessageData.Message.IsPublished = true;
                }
            }

            if (!manProcRow.Isfedresurs_dateNull())
            {
                // Formatted with the current culture's short date pattern, like every other date
                // in this model.
                MessageData.Message.PublishDate = manProcRow.fedresurs_date.ToShortDateString();
            }
        }

        MessageData.Procedure = new Procedure
        {
            ProcedureType = tempProcType
        };
        // Every text field starts as an empty string, so a field that no branch below sets is
        // serialized as "" rather than null.
        MessageData.Debtor = new Model.Debtor
        {
            Title = string.Empty,
            TitleRodPadezh = string.Empty,
            Ogrn = deptorRow.IsogrnNull() ? string.Empty : deptorRow.ogrn,
            Inn = deptorRow.IsinnNull() ? string.Empty : deptorRow.inn,
            Snils = deptorRow.IssnilsNull() ? string.Empty : ReplaceFedresursDateInSnils(deptorRow.snils),
            IsAddressFact = false,
            Address = string.Empty,
            PreviousNames = string.Empty,
            BirthDate = string.Empty,
            BirthPlace = string.Empty,
            ProcBeginText = string.Empty
        };
        // Each address part becomes an empty string when its column is null.
        var postIndex = deptorRow.Ispost_indexNull() ? string.Empty : deptorRow.post_index;
        var regionOrCity = deptorRow.Isregion1Null() ? string.Empty : deptorRow.region1;
        var cityOnly = deptorRow.IscityNull() ? string.Empty : deptorRow.city;
        var address = deptorRow.Isa_addressNull() ? string.Empty : deptorRow.a_address;
        // В ЕФРСБ почтовый адрес и городской/регион указывается в одном поле, по-этому сшиваем
        // город/регион почтового адреса с регионом ул/местом проживания
        if (tempProcType == "РД" || tempProcType == "РИ" || tempProcType == "УД")
        {
            // Only when all four address parts are empty does region2 supply the address, and
            // IsAddressFact is then set to true.
            if (string.IsNullOrEmpty(postIndex) && string.IsNullOrEmpty(regionOrCity) && string.IsNullOrEmpty(cityOnly) && string.IsNullOrEmpty(address))
            {
                MessageData.Debtor.Address = deptorRow.Isregion2Null() ? string.Empty : deptorRow.region2;
                MessageData.Debtor.IsAddressFact = true;
            }
            else
            {
                MessageData.Debtor.Address = StringUtils.Address(postIndex, regionOrCity, cityOnly, address);
                MessageData.Debtor.IsAddressFact = false;
            }

            // A deregistered debtor under the "УД" code gets this fixed text in place of any
            // address built above.
            if (tempProcType == "УД" && deptorRow.deregistred)
            {
                MessageData.Debtor.Address = "снят с регистрации в связи со смертью";
            }
        }
        else
        {
            // Other procedure codes join the same four parts through GetFullAddress.
            MessageData.Debtor.Address = StringUtils.GetFullAddress(postIndex, regionOrCity, cityOnly, address);
        }

        // For the three codes "РД", "РИ" and "УД", the title is built from the debtor's first,
        // middle and last names.
        if (tempProcType == "РД" || tempProcType == "РИ" || tempProcType == "УД")
        {
            var lastName = deptorRow.Islast_nameNull() ? string.Empty : deptorRow.last_name;
            var firstName = deptorRow.Isfirst_nameNull() ? string.Empty : deptorRow.first_name;
            var middleName = deptorRow.Ismiddle_nameNull() ? string.Empty : deptorRow.middle_name;
            MessageData.Debtor.Title = StringUtils.FullName(firstName, middleName, lastName);
        }
        else
        {
            MessageData.Debtor.Title = "";
        }

        // The three name-based codes take the genitive full name from the name declension. Every
        // other code puts the genitive of the name column into both Title and TitleRodPadezh,
        // replacing the empty Title set just above.
        switch (tempProcType)
        {
            case "РД":
                var debtorFIODeclension = DebtorDeclension.GetNameDeclension(deptorRow);
                MessageData.Debtor.TitleRodPadezh = DeclensionUtils.GetFullName(debtorFIODeclension, Padezh.Genitive);
                break;
            case "РИ":
            case "УД":
                var applicantFIODeclension = DebtorDeclension.GetNameDeclension(deptorRow);
                MessageData.Debtor.TitleRodPadezh = DeclensionUtils.GetFullName(applicantFIODeclension, Padezh.Genitive);
                break;
            default:
                MessageData.Debtor.Title = deptorRow.IsnameNull() ? string.Empty : DeclensionUtils.GetTextToPadezh(deptorRow.name, Padezh.Genitive);
                MessageData.Debtor.TitleRodPadezh = deptorRow.IsnameNull() ? string.Empty : DeclensionUtils.GetTextToPadezh(deptorRow.name, Padezh.Genitive);
                break;
        }

        // Previous names are filled only for the name-based codes, and only when the list column
        // is non-empty and yields a non-empty formulation.
        if (tempProcType == "РД" || tempProcType == "РИ" || tempProcType == "УД")
        {
            var previousNames = string.Empty;
            if (!deptorRow.Isprevious_fio_listNull() && !string.IsNullOrEmpty(deptorRow.previous_fio_list))
            {
                var formulation = PreviousFIOFormulation.GetFullFormulation(deptorRow, true);

                if (!string.IsNullOrEmpty(formulation))
                {
                    previousNames = formulation;
                }
            }

            MessageData.Debtor.PreviousNames = previousNames;
        }
        else
        {
            MessageData.Debtor.PreviousNames = string.Empty;
        }

        // A null birth date or birth place leaves the empty string from the initializer.
        if (tempProcType == "РД" || tempProcType == "РИ" || tempProcType == "УД")
        {
            if (!deptorRow.Isdate_birthNull())
            {
                MessageData.Debtor.BirthDate = deptorRow.date_birth.ToShortDateString();
            }

            if (!deptorRow.Isplace_birthNull())
            {
                MessageData.Debtor.BirthPlace = deptorRow.place_birth;
            }
        }
        else
        {
            MessageData.Debtor.BirthDate = string.Empty;
            MessageData.Debtor.BirthPlace = string.Empty;
        }

        // The opening phrase depends on the procedure code. Codes not listed here keep an empty
        // ProcBeginText.
        switch (tempProcType)
        {
            case "Н":
            case "КП":
                MessageData.Debtor.ProcBeginText = "признано несостоятельным (банкротом), открыто конкурсное производство.";
                break;
            case "ОД":
                MessageData.Debtor.ProcBeginText = "признано несостоятельным (банкротом) по упрощенной процедуре отсутствующего должника, открыто конкурсное производство.";
                break;
            case "ВУ":
                MessageData.Debtor.ProcBeginText = "введена процедура внешнего управления.";
                break;
            case "РД":
            case "РИ":
                MessageData.Debtor.ProcBeginText = "признан несостоятельным ";
                // A false sex flag selects the feminine wording of the phrase.
                if (!deptorRow.sex)
                {
                    MessageData.Debtor.ProcBeginText = "признана несостоятельной ";
                }

                break;
            case "УД":
                // For "УД", the deceased-debtor foundation text gets a trailing period, and a
                // non-null death date is added.
                MessageData.Debtor.ProcBeginText = StringExtentios.AddTrailingPeriod(ManagerProcedureBO.GetDeceasedFoundation(manProcRow, deptorRow));
                MessageData.Debtor.DeathDate = deptorRow.Isdate_deathNull() ? string.Empty : deptorRow.date_death.ToShortDateString();
                break;
        }

        // Manager text fields start empty and are filled below. The additional info depends on the
        // message settings stored for this procedure.
        MessageData.Manager = new Manager
        {
            FullName = "",
            Snils = managerRow.IssnilsNull() ? string.Empty : ReplaceFedresursDateInSnils(managerRow.snils),
            Inn = managerRow.IsinnNull() ? string.Empty : managerRow.inn,
            Role = "",
            PostAddress = "",
            AdditionalInfoBySettings = GetAdditionalSettingsInfoText(manProcRow, managerRow)
        };
        var lastName1 = managerRow.IslastnameNull() ? string.Empty : managerRow.lastname;
        var firstName1 = managerRow.IsfirstnameNull() ? string.Empty : managerRow.firstname;
        var middleName1 = managerRow.IsmiddlenameNull() ? string.Empty : managerRow.middlename;
        MessageData.Manager.FullName = StringUtils.FullName(firstName1, middleName1, lastName1);
        // Role is the ablative title plus "утвержден", with "а " appended when the sex flag is
        // false and " " otherwise. A title T therefore becomes "T утверждена " in the first case
        // and "T утвержден " in the second.
        MessageData.Manager.Role = ManagerTitleController.GetTitle(manProcRow, Padezh.Ablative, true, false, true);
        MessageData.Manager.Role += " утвержден";
        MessageData.Manager.RoleDP = ManagerTitleController.GetTitle(manProcRow, Padezh.Dative, false, false, true);
        if (!managerRow.sex)
        {
            MessageData.Manager.Role += "а ";
        }
        else
        {
            MessageData.Manager.Role += " ";
        }
        {
            // When c_address is null, the postal address is assembled from the four a_ address
            // columns instead.
            MessageData.Manager.PostAddress = managerRow.Isc_addressNull()
                ? StringUtils.GetFullAddress(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address)
                : managerRow.c_address;
        }

        MessageData.ManagerSRO = new ManagerSRO
        {
            Title = managerRow.IsmemberofNull() ? DeclensionUtils.GetTextToPadezh(managerRow["memberof"].ToString(), Padezh.Genitive) : ManagerBO.GetSroNameToPadezh(managerRow["memberof"].ToString(), Padezh.Genitive),
            Inn = managerRow.Issro_innNull() ? string.Empty : managerRow.sro_inn,
            Ogrn = managerRow.Issro_ogrnNull() ? string.Empty : managerRow.sro_ogrn,
            Address = managerRow.Issro_addressNull() ? string.Empty : managerRow.sro_address
        };
        MessageData.CourtCaseNumber = manProcRow.verdict_def_id;
        // Court data comes from the contact row referenced by the procedure, and [0] expects that
        // row to exist.
        var contactRow = ContactBO.GetById(manProcRow.contact_id).Contact[0];
        MessageData.Court = new Court
        {
            Title = contactRow.IslastnameNull() ? string.Empty : contactRow.lastname,
            AddressWithoutIndex = StringUtils.Address(string.Empty, contactRow.region1, contactRow.city, contactRow.a_address),
            TitleRodPadezh = contactRow.IslastnameNull() ? string.Empty : DeclensionUtils.GetTextToPadezh(contactRow.lastname, Padezh.Genitive)
        };
        // The integer foundation columns are cast directly to the DocumentOnInproductionProcedure
        // enum.
        MessageData.BeginFoundation = new BeginFoundation
        {
            FoundationType = (OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)manProcRow.beginFoundation,
            DocDate = manProcRow.procedure_start.ToShortDateString(),
            ResoluteDate = manProcRow.Isproc_start_resoluteNull() ? string.Empty : manProcRow.proc_start_resolute.ToShortDateString(),
            CourtNameGenitive = string.IsNullOrEmpty(manProcRow.begin_foundation_court) ? string.Empty : DeclensionUtils.GetTextToPadezh(manProcRow.begin_foundation_court, Padezh.Genitive)
        };
        MessageData.AssignFoundation = new AssignFoundation
        {
            FoundationType = (OBVEVO.Domain.ManagerProcedure.DocumentOnInproductionProcedure)manProcRow.appointFoundation,
            DocDate = manProcRow.Isassigned_manager_dateNull() ? string.Empty : manProcRow.assigned_manager_date.ToShortDateString(),
            ResoluteDate = manProcRow.Isassigned_manager_resoluteNull() ? string.Empty : manProcRow.assigned_manager_resolute.ToShortDateString(),
            CourtNameGenitive = string.IsNullOrEmpty(manProcRow.appoint_foundation_court) ? string.Empty : DeclensionUtils.GetTextToPadezh(manProcRow.appoint_foundation_court, Padezh.Genitive)
        };
        MessageData.RegistryClose = new RegistryClose
        {
            Date = manProcRow.Isregistryclose_dateNull() ? string.Empty : manProcRow.registryclose_date.ToShortDateString()
        };
        // The date parts start empty and stay empty when no next session is stored. FullText
        // depends only on the settings flag.
        MessageData.NextSession = new NextSession
        {
            Date = "",
            Hours = "",
            Min = "",
            FullText = GetNextCourtHearingFullText(manProcRow)
        };
        // Hours are written without padding and minutes always with two digits: 9:05 gives Hours
        // "9" and Min "05", and 9:00 gives Min "00".
        if (!manProcRow.Isnext_session_dateNull())
        {
            MessageData.NextSession.Date = manProcRow.next_session_date.ToShortDateString();
            MessageData.NextSession.Hours = manProcRow.next_session_date.Hour.ToString();
            MessageData.NextSession.Min = manProcRow.next_session_date.Minute.ToString();
            if (manProcRow.next_session_date.Hour > 0)
            {
                MessageData.NextSession.Hours = manProcRow.next_session_date.Hour.ToString();
            }

            MessageData.NextSession.Min = manProcRow.next_session_date.Minute.ToString();
            if (manProcRow.next_session_date.Minute > 0)
            {
                if (MessageData.NextSession.Min.Length == 1)
                {
                    MessageData.NextSession.Min = "0" + MessageData.NextSession.Min;
                }
            }
            else
            {
                MessageData.NextSession.Min = "00";
            }
        }

        // The model also stays in the MessageData field, where PublishMessageToFedresurs later
        // replaces its Message part.
        return JsonConvert.SerializeObject(MessageData);
    }

    /// <summary>
    /// Each contact item enabled in the procedure's message settings is appended through
    /// AppendWithComma, in the order telephone, fax, mobile phone, e-mail. With every flag off, the
    /// result is an empty string.
    /// </summary>
    public static string GetAdditionalSettingsInfoText(ManagerProcedureDS.ManagerProcedureRow manProcRow, ManagerDS.ManagerRow managerRow)
    {
        var settings = EfrsbMessageSettingsController.GetEfrsbMessageSettingsOrDefault(manProcRow);
        StringBuilder resultStringBuilder = new StringBuilder();

        if (settings.ShowTelephoneAU)
        {
            resultStringBuilder.AppendWithComma(EfrsbMessageTextHelper.GetTelephoneOrEmptyText(managerRow));
        }

        if (settings.ShowFaxAU)
        {
            resultStringBuilder.AppendWithComma(EfrsbMessageTextHelper.GetFaxOrEmptyText(managerRow));
        }

        if (settings.ShowMobilePhoneAU)
        {
            resultStringBuilder.AppendWithComma(EfrsbMessageTextHelper.GetMobilePhoneOrEmptyText(managerRow));
        }

        if (settings.ShowEMailAU)
        {
            resultStringBuilder.AppendWithComma(EfrsbMessageTextHelper.GetEMailOrEmptyText(managerRow, manProcRow));
        }

        return resultStringBuilder.ToString();
    }

    /// <summary>
    /// Returns an empty string when the settings hide the next hearing date; otherwise returns the
    /// helper's hearing text for the row.
    /// </summary>
    public static string GetNextCourtHearingFullText(ManagerProcedureDS.ManagerProcedureRow manProcRow)
    {
        var settings = EfrsbMessageSettingsController.GetEfrsbMessageSettingsOrDefault(manProcRow);

        if (!settings.ShowDateNextCourtHearing)
        {
            return string.Empty;
        }

        return EfrsbMessageTextHelper.GetNextCourtHearingText(manProcRow);
    }

    /// <summary>
    /// Keeps the cached settings and the row's JSON column in step. It dereferences the cached row,
    /// so GetMessageData must have run first.
    /// </summary>
    public void UpdateEfrsbMessageSettingsInfo(EfrsbMessageSettingsInfo info)
    {
        _efrsbMessageSettingsInfo = info;
        GetManProcRow.efrsb_message_settings_json = info.GetJson();
    }


    /// <summary>
    /// An existing file is opened through the shell. Otherwise an alert dialog is shown, passing
    /// the case number when the row has one. Errors are logged and not rethrown to the page.
    /// </summary>
    public void OpenCourtDocByPath(string path)
    {
        try
        {
            if (File.Exists(path))
            {
                Process.Start(path);
            }
            else
            {
                FormCourtDocumentAlert fr;

                if (_manProcDS.ManagerProcedure[0].Isverdict_def_idNull())
                {
                    fr = new FormCourtDocumentAlert();
                }
                else
                {
                    fr = new FormCourtDocumentAlert(_manProcDS.ManagerProcedure[0].verdict_def_id);
                }

                fr.ShowDialog();
            }
        }
        catch (Exception e)
        {
            _log.ErrorFormat("Произошла ошибка при открытии определения суда: {0}", e);
        }
    }

    /// <summary>
    /// An empty case number is ignored. Otherwise the URL is the configured base link plus
    /// "Card?number=" plus the number.
    /// </summary>
    public void OpenKadArbitrCase(string courtCaseNumber)
    {
        if (string.IsNullOrEmpty(courtCaseNumber))
        {
            return;
        }

        try
        {
            StringBuilder linkKad = new StringBuilder();
            linkKad.Append(OBVEVO.Common.Settings.Instance.ALinkArbitr);
            linkKad.Append("Card?number=");
            linkKad.Append(courtCaseNumber);
            WinAPIWrapper.ShellExecute(linkKad.ToString());
        }
        catch (Exception ex)
        {
            _log.ErrorFormat("Произошла ошибка при открытии дела на kad.arbitr.ru: {0}", ex);
        }
    }

    public void OpenFedresursMessage(string messageNumber)
    {
        try
        {
            // UseShellExecute makes the system open the URL with its default handler.
            Process.Start(new ProcessStartInfo(_fedresursDetailLink + messageNumber) { UseShellExecute = true });
        }
        catch (Exception ex)
        {
            _log.ErrorFormat("Произошла ошибка при открытии объявления ЕФРСБ: {0}", ex);
        }
    }

    /// <summary>
    /// The page passes the edited message as JSON, and it replaces MessageData.Message before the
    /// dialog closes with OK. A deserialization failure is logged and closes the dialog with Cancel
    /// instead.
    /// </summary>
    public void PublishMessageToFedresurs(string messageInfoJson)
    {
        try
        {
            var messageData = JsonConvert.DeserializeObject<Model.Message>(messageInfoJson);
            MessageData.Message = messageData;
            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }
        catch (Exception ex)
        {
            _log.ErrorFormat("Ошибка при десериализации данных о сообщении ЕФРСБ: {0}", ex);
            DialogResult = System.Windows.Forms.DialogResult.Cancel;
            Close();
        }
    }

    public void CloseForm()
    {
        DialogResult = System.Windows.Forms.DialogResult.Cancel;
        Close();
    }

    /// <summary>
    /// The question is shown modally with this form as owner, and the answer goes back to the page
    /// as a bool.
    /// </summary>
    public bool YesNo(string message)
    {
        return Alert.YesNo(this, message);
    }

    /// <summary>
    /// The settings dialog saves to the database itself. The statistic is sent whether or not the
    /// user saved, and true tells the page that new settings were applied.
    /// </summary>
    public bool OpenMessageSetting()
    {
        var res = EfrsbMessageSettingsController.OpenFormWithSavingInDB(_manProcId, GetEfrsbMessageSettingsInfo, this);
        _bridge.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DMEfrsbAnswerDlg);
        if (res != null)
        {
            UpdateEfrsbMessageSettingsInfo(res);
            return true;
        }

        return false;
    }

    /// <summary>
    /// Shown until the user ticks the checkbox; the returned value is stored as the global
    /// do-not-show setting.
    /// </summary>
    public void ShowInfoAboutMessageEditedByUser()
    {
        if (!OBVEVO.Common.Settings.Instance.DoNotShowEfrsbMessageSettingsInfo)
        {
            OBVEVO.Common.Settings.Instance.DoNotShowEfrsbMessageSettingsInfo = MessageWithCheckBoxController.ShowInfoAboutEditMessageByUser(this);
        }
    }

    /// <summary>
    /// Returns the callback id at once. formData travels in the FormOperation slot and names the
    /// clicked field, which chooses the tab to open, and the page later gets the result through
    /// window.externalObj.success under the same id.
    /// </summary>
    public string OpenDebtorForm(string formData)
    {
        var callbackId = Guid.NewGuid();
        var arg = new BwFormArgs(callbackId, "OpenDebtorForm", formData, string.Empty);
        ShowWebFormAndSendExternalScript(arg);
        return callbackId.ToString();
    }

    public string OpenManagerPropsForm(string formData)
    {
        var callbackId = Guid.NewGuid();
        var arg = new BwFormArgs(callbackId, "OpenManagerPropsForm", formData, string.Empty);
        ShowWebFormAndSendExternalScript(arg);
        return callbackId.ToString();
    }

    public string OpenManagerProcedurePropsForm(string formData)
    {
        var callbackId = Guid.NewGuid();
        var arg = new BwFormArgs(callbackId, "OpenManagerProcedurePropsForm", formData, string.Empty);
        ShowWebFormAndSendExternalScript(arg);
        return callbackId.ToString();
    }

    public string OpenCourtContactProps(string formData)
    {
        var callbackId = Guid.NewGuid();
        var arg = new BwFormArgs(callbackId, "OpenCourtContactProps", formData, string.Empty);
        ShowWebFormAndSendExternalScript(arg);
        return callbackId.ToString();
    }

    public void OnChangeEditMode()
    {
        _bridge.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DMEfrsbAnswerPreview);
    }

    private BackgroundWorker _backgroundWorker;

    /// <summary>
    /// A new worker is made per request and the field is overwritten; each worker is unhooked on its
    /// own completion.
    /// </summary>
    private void ShowWebFormAndSendExternalScript(BwFormArgs args)
    {
        // Running the work asynchronously lets the call from the page return before any dialog
        // opens.
        _backgroundWorker = new BackgroundWorker();

        _backgroundWorker.DoWork += _backgroundWorker_DoWork;
        _backgroundWorker.RunWorkerCompleted += _backgroundWorker_RunWorkerCompleted;

        _backgroundWorker.RunWorkerAsync(args);
    }

    /// <summary>
    /// Runs on a worker thread. Invoke moves the whole switch onto the form's UI thread and waits
    /// for it to finish, so the bridge dialogs are opened from the thread that owns the form.
    /// </summary>
    private void _backgroundWorker_DoWork(object sender, DoWorkEventArgs workArgs)
    {
        var formArgs = (BwFormArgs)workArgs.Argument;

        // The response repeats the callback id, form name and operation, and Data is filled below.
        var responseArgs = new BwFormArgs(formArgs.CallbackId, formArgs.FormName, formArgs.FormOperation, string.Empty);
        var resultData = string.Empty;

        try
        {
            this.Invoke(new Action(() =>
            {
                switch (formArgs.FormName)
                {
                    case "OpenDebtorForm":
                        var stringResultDebtor = string.Empty;
                        switch (formArgs.FormOperation)
                        {
                            case "debtor":
                            case "debtorOgrn":
                            case "debtorInn":
                            case "inn":
                            case "ogrn":
                            case "snils":
                            case "birthPlace":
                            case "birthDate":
                                stringResultDebtor = _bridge.OpenDebtorProps(_manProcId, "OpenDebtorGeneralTab");
                                break;
                            case "address":
                            case "debtorAddress":
                                stringResultDebtor = _bridge.OpenDebtorProps(_manProcId, "OpenDebtorContactInfoTab");
                                break;
                            case "previousNames":
                                stringResultDebtor = _bridge.OpenDebtorProps(_manProcId, "OpenDebtorPreviousNamesTab");
                                break;
                            default:
                                stringResultDebtor = _bridge.OpenDebtorProps(_manProcId);
                                break;
                        }

                        // An empty bridge result becomes "{}", so the page still receives JSON.
                        resultData = string.IsNullOrEmpty(stringResultDebtor) ? "{}" : stringResultDebtor;
                        break;
                    case "OpenManagerPropsForm":
                        var stringResultArbitrManager = string.Empty;
                        switch (formArgs.FormOperation)
                        {
                            case "managerFullName":
                            case "managerInn":
                            case "managerSnils":
                            case "sro":
                            case "sroOgrn":
                            case "sroInn":
                            case "sroAddress":
                                stringResultArbitrManager = _bridge.OpenManagerProps(_manProcId, "MainTab");
                                break;
                            case "postAddress":
                                stringResultArbitrManager = _bridge.OpenManagerProps(_manProcId, "ManagerAddressTab");
                                break;
                            case "additionalInfoBySettings":
                                // Additional info opens the address tab, like postAddress, and
                                // also records its own statistic.
                                stringResultArbitrManager = _bridge.OpenManagerProps(_manProcId, "ManagerAddressTab");
                                _bridge.SendDatamartStatistic(Interop.Datamart.DMStatisticSections.DMEfrsbAnswerDlgAdditionalInfoTextBox);
                                break;
                            default:
                                stringResultArbitrManager = _bridge.OpenManagerProps(_manProcId);
                                break;
                        }

                        resultData = string.IsNullOrEmpty(stringResultArbitrManager) ? "{}" : stringResultArbitrManager;
                        break;
                    case "OpenManagerProcedurePropsForm":
                        var stringResultIntropocedure = "{}";
                        if (FormSettings.BlockOpenManagerProcedureAndShowAlert)
                        {
                            // When blocked, resultData stays empty, so the page receives an empty
                            // string rather than "{}".
                            Alert.Info(this, "Окно со свойствами процедуры уже открыто!");
                            break;
                        }
                        else
                        {
                            switch (formArgs.FormOperation)
                            {
                                case "nextSession":
                                case "court":
                                case "beginFoundation":
                                case "resoluteDate":
                                case "courtCaseNumber":
                                case "docDate":
                                    stringResultIntropocedure = _bridge.OpenManagerProcedureProps(_manProcId, "MainTab");
                                    break;
                                case "registryClose":
                                    stringResultIntropocedure = _bridge.OpenManagerProcedureProps(_manProcId, "AdditionalTab");
                                    break;
                                case "fedresursMessageNumber":
                                    stringResultIntropocedure = _bridge.OpenManagerProcedureProps(_manProcId, "PublishInfo");
                                    break;
                                default:
                                    stringResultIntropocedure = _bridge.OpenManagerProcedureProps(_manProcId, string.Empty);
                                    break;
                            }

                            resultData = string.IsNullOrEmpty(stringResultIntropocedure) ? "{}" : stringResultIntropocedure;
                            break;
                        }
                    case "OpenCourtContactProps":
                        var stringResultContact = string.Empty;
                        stringResultContact = _bridge.OpenCourtContactProps(_manProcId, "contactInfoTab");
                        resultData = string.IsNullOrEmpty(stringResultContact) ? "{}" : stringResultContact;
                        break;
                }

                responseArgs.Data = resultData;
                workArgs.Result = responseArgs;
            }));
        }
        catch (Exception ex)
        {
            // Any exception, including one thrown inside Invoke, makes the page receive "error"
            // under the same callback id.
            _log.ErrorFormat("Ошибка при открытии форм для редактирования данных: {0}", ex);
            responseArgs.Data = "error";
            workArgs.Result = responseArgs;
        }
    }

    /// <summary>
    /// Runs on the UI thread that started the worker. The script call is skipped when the browser
    /// handle no longer exists, for example after the form has closed.
    /// </summary>
    private void _backgroundWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
    {
        try
        {
            var result = (BwFormArgs)e.Result;
            if (wbMain.IsHandleCreated)
            {
                wbMain.InvokeScript("window.externalObj.success", result.CallbackId, result.Data);
            }
        }
        catch (Exception ex)
        {
            _log.ErrorFormat("Ошибка при заверешнии открытия форм для редактирования данных: {0}", ex);
        }

        // Unhooks this worker's handlers. The field is cleared only if it still points to this
        // worker, so a newer request's worker is kept.
        var worker = (BackgroundWorker)sender;
        worker.DoWork -= _backgroundWorker_DoWork;
        worker.RunWorkerCompleted -= _backgroundWorker_RunWorkerCompleted;
        if (ReferenceEquals(_backgroundWorker, worker))
        {
            _backgroundWorker = null;
        }
    }

    /// <summary>
    /// ObjectForScripting is assigned before Navigate so the page's script can reach this form as
    /// soon as it loads.
    /// </summary>
    private void FormFedresursMessagePrepare_Load(object sender, EventArgs e)
    {
        wbMain.ObjectForScripting = this;
        wbMain.Navigate(PathHelper.FedresursMessagePreparePath);
    }

    /// <summary>
    /// Splits on spaces and hyphens, and when exactly four parts result, rejoins them as three
    /// hyphen-separated groups followed by a space and the last group: "123 456 789 01" becomes
    /// "123-456-789 01". Any other shape is returned unchanged.
    /// </summary>
    private string ReplaceFedresursDateInSnils(string snils)
    {
        var result = snils;

        var parts = snils.Split(' ', '-');
        if (parts.Count() == 4)
        {
            result = $"{parts[0]}-{parts[1]}-{parts[2]} {parts[3]}";
        }

        return result;
    }

    /// <summary>
    /// Disposes the designer container when disposing, then the base form.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }

        base.Dispose(disposing);
    }

    private IContainer components;
    private WebBrowser wbMain;

    /// <summary>
    /// A fixed-size dialog centered on its parent and filled entirely by the browser. It wires the
    /// Load handler that starts the page.
    /// </summary>
    private void InitializeComponent()
    {
        wbMain = new System.Windows.Forms.WebBrowser();
        SuspendLayout();
        wbMain.Dock = System.Windows.Forms.DockStyle.Fill;
        wbMain.Location = new System.Drawing.Point(0, 0);
        wbMain.MinimumSize = new System.Drawing.Size(20, 20);
        wbMain.Name = "wbMain";
        wbMain.Size = new System.Drawing.Size(889, 646);
        wbMain.TabIndex = 0;
        AutoScaleDimensions = new System.Drawing.SizeF(96f, 96f);
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
        ClientSize = new System.Drawing.Size(889, 646);
        Controls.Add(wbMain);
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
        MaximizeBox = false;
        MinimizeBox = false;
        Name = "FormFedresursMessagePrepare";
        ShowIcon = false;
        ShowInTaskbar = false;
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
        Text = "Подать сообщение на ЕФРСБ";
        Load += new System.EventHandler(FormFedresursMessagePrepare_Load);
        ResumeLayout(false);
    }
}
