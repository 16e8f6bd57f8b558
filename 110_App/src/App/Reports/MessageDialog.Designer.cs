using log4net;

namespace App.Reports
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class MessageDialog : System.Windows.Forms.Form, global::App.Core.ITextCodec
    {
        #region Constructores

        static readonly log4net.ILog Log = LogManager.GetLogger(typeof(MessageDialog));

        readonly global::CreditorRegistry.ManagerProcedureDataSet _procedures;
        readonly System.Guid _procedureId;
        global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow _record;
        OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo _settings;
        public global::Persistence.BankruptcyNotice Message;
        readonly global::Persistence.IRecordNameProvider _nameProvider;

        public MessageDialog(global::CreditorRegistry.ManagerProcedureDataSet procedures, global::Persistence.IRecordNameProvider nameProvider, DialogOptions options = null)
        {
            Message = new global::Persistence.BankruptcyNotice();
            Options = new DialogOptions();
            _siteUrlPrefix = string.Format(global::App.Resources.StringTable.CxB(), global::AmaCore.AppConfig.k().SignerName);

            this.InitializeComponent();
            _procedures = procedures;
            _procedureId = procedures.A[0].IdentifierValue4;
            _nameProvider = nameProvider;
            if (options != null)
            {
                Options = options;
            }
        }

        global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow CurrentRecord
        {
            get
            {
                return _record;
            }
        }

        OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo MessageSettings
        {
            get
            {
                if (_settings == null)
                {
                    _settings = global::App.Storage.EfrsbSettingsStore.FromRecord(this.CurrentRecord);
                }

                return _settings;
            }
        }

        #endregion

        #region Свойства и методы, вызываемые с JavaScript

        public string GetName()
        {
            var documents = new System.Collections.Generic.List<global::GARTARO.Domain.CourtDocInfo>();
            documents = global::DataSync.CourtDocRepository.LoadDocumentList(_procedures.A[0].IdentifierValue4, false);
            foreach (global::GARTARO.Domain.CourtDocInfo document in documents)
            {
                System.DateTime published = document.PublishDate;
                var publishedUtc = new System.DateTime(published.Year, published.Month, published.Day, published.Hour, published.Minute, published.Second, System.DateTimeKind.Utc);
                document.PublishDate = publishedUtc;
            }
            string json = Newtonsoft.Json.JsonConvert.SerializeObject(documents);
            return json;
        }

        public string SerializeOptions()
        {
            string json = Newtonsoft.Json.JsonConvert.SerializeObject(Options);
            return json;
        }

        public string GetCode()
        {
            global::DataSync.DebtorTable.DebtorRow debtor = global::DataAccess.DebtorRepository.LoadDebtorDefault(_procedures.A[0].B).A[0];
            global::CreditorRegistry.ManagerDataSet.ManagerRow manager = global::DataAccess.DebtorRepository2.B(_procedures.A[0].A).A[0];
            global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure = _procedures.A[0];
            _record = procedure;
            string kind = global::App.Data4.RecordHelper.GetDeadlineKindName(global::App.Data4.RecordHelper.FindAssetType(procedure.a, null));
            if (!procedure.IsColumn47Null() && !string.IsNullOrEmpty(procedure.ag))
            {
                global::Persistence.BankruptcyNotice saved;
                try
                {
                    string savedJson = procedure.ag;
                    saved = Newtonsoft.Json.JsonConvert.DeserializeObject<System.Collections.Generic.List<global::Persistence.BankruptcyNotice>>(savedJson)[0];
                    Message.Message = new global::Persistence.MessageInfo2 { EditedText = saved.Message.EditedText, IsPublished = saved.Message.IsPublished, MessageType = global::App.Resources.StringTable.Egd(), MessageNumber = saved.Message.MessageNumber, PublishDate = saved.Message.PublishDate };
                }
                catch (System.Exception ex)
                {
                    Log.ErrorFormat("Ошибка разбора adate", ex);
                    Message.Message = new global::Persistence.MessageInfo2 { MessageType = global::App.Resources.StringTable.Egd() };
                }
            }
            else
            {
                Message.Message = new global::Persistence.MessageInfo2 { EditedText = string.Empty, IsPublished = false, MessageType = global::App.Resources.StringTable.Egd(), MessageNumber = procedure.IsColumn32Null() ? string.Empty : procedure.TextValue15 };
                if (!procedure.IsColumn32Null() && !string.IsNullOrEmpty(procedure.TextValue15))
                {
                    Message.Message.IsPublished = true;
                }

                if (procedure.IsColumn29Null() == false)
                {
                    Message.Message.PublishDate = procedure.DateValue12.ToShortDateString();
                }
            }
            Message.Procedure = new global::Persistence.ProcedureInfo2 { ProcedureType = kind };
            Message.Debtor = new global::Persistence.DebtorInfo2 { Title = string.Empty, TitleRodPadezh = string.Empty, Ogrn = debtor.at() ? string.Empty : debtor.D, Inn = debtor.ar() ? string.Empty : debtor.C, Snils = debtor.bk() ? string.Empty : this.FormatRegionAddress(debtor.y), IsAddressFact = false, Address = string.Empty, PreviousNames = string.Empty, BirthDate = string.Empty, BirthPlace = string.Empty, ProcBeginText = string.Empty };
            string region = debtor.Bc() ? string.Empty : debtor.h;
            string district = debtor.Bd() ? string.Empty : debtor.I;
            string city = debtor.Be() ? string.Empty : debtor.i;
            string street = debtor.Bf() ? string.Empty : debtor.J;
            if (kind == "отмене" || kind == "передаче частной жалобы в суд" || kind == "отмене по делам об административных правонарушениях")
            {
                if (string.IsNullOrEmpty(region) && string.IsNullOrEmpty(district) && string.IsNullOrEmpty(city) && string.IsNullOrEmpty(street))
                {
                    Message.Debtor.Address = debtor.Bh() ? string.Empty : debtor.K;
                    Message.Debtor.IsAddressFact = true;
                }
                else
                {
                    Message.Debtor.Address = global::AmaCore.TextUtils.JoinParts(region, district, city, street, global::AmaCore.TextUtils.JoinMode.Standard);
                    Message.Debtor.IsAddressFact = false;
                }

                if (kind == "отмене по делам об административных правонарушениях" && debtor.aj)
                {
                    Message.Debtor.Address = "Вынесение судебного приказа по заявленным требованиям о взыскании административного штрафа";
                }
            }
            else
            {
                Message.Debtor.Address = global::AmaCore.TextUtils.JoinWithSeparators(region, district, city, street);
            }

            string patronymic;
            string surname;
            string firstName;
            if (kind == "отмене" || kind == "передаче частной жалобы в суд" || kind == "отмене по делам об административных правонарушениях")
            {
                patronymic = debtor.bi() ? string.Empty : debtor.x;
                surname = debtor.bg() ? string.Empty : debtor.w;
                firstName = debtor.bh() ? string.Empty : debtor.X;
                Message.Debtor.Title = global::AmaCore.TextUtils.FormatPersonName(surname, firstName, patronymic);
            }
            else
            {
                Message.Debtor.Title = "в суде";
            }

            if (kind == "отмене")
            {
                OBVEVO.Domain.Declension.DeclensionFIOInfo fioInfo = global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
                Message.Debtor.TitleRodPadezh = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(fioInfo, OBVEVO.Domain.Declension.Padezh.Genitive);
            }
            else if (kind == "передаче частной жалобы в суд" || kind == "отмене по делам об административных правонарушениях")
            {
                OBVEVO.Domain.Declension.DeclensionFIOInfo fioInfo = global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
                Message.Debtor.TitleRodPadezh = global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(fioInfo, OBVEVO.Domain.Declension.Padezh.Genitive);
            }
            else
            {
                Message.Debtor.Title = debtor.ap() ? string.Empty : global::AmaCore.TextUtils.DeclinePhrase(debtor.B, OBVEVO.Domain.Declension.Padezh.Genitive);
                Message.Debtor.TitleRodPadezh = debtor.ap() ? string.Empty : global::AmaCore.TextUtils.DeclinePhrase(debtor.B, OBVEVO.Domain.Declension.Padezh.Genitive);
            }

            string previousNames;
            string formattedNames;
            if (kind == "отмене" || kind == "передаче частной жалобы в суд" || kind == "отмене по делам об административных правонарушениях")
            {
                previousNames = string.Empty;
                if (!debtor.bv() && !string.IsNullOrEmpty(debtor.aE))
                {
                    formattedNames = global::AppointmentSync.DebtorNameFormatter.FormatWithCount(debtor, true);
                    if (!string.IsNullOrEmpty(formattedNames))
                    {
                        previousNames = formattedNames;
                    }
                }

                Message.Debtor.PreviousNames = previousNames;
            }
            else
            {
                Message.Debtor.PreviousNames = string.Empty;
            }

            if (kind == "отмене" || kind == "передаче частной жалобы в суд" || kind == "отмене по делам об административных правонарушениях")
            {
                if (!debtor.bq())
                {
                    Message.Debtor.BirthDate = debtor.ab.ToShortDateString();
                }

                if (!debtor.br())
                {
                    Message.Debtor.BirthPlace = debtor.aC;
                }
            }
            else
            {
                Message.Debtor.BirthDate = string.Empty;
                Message.Debtor.BirthPlace = string.Empty;
            }

            switch (kind)
            {
                case "обжалования":
                case "обжаловании":
                    {
                        Message.Debtor.ProcBeginText = global::App.Resources.StringTable.Ege();
                        break;
                    }

                case "оспаривания":
                    {
                        Message.Debtor.ProcBeginText = "оспаривании";
                        break;
                    }

                case "оспаривании":
                    {
                        Message.Debtor.ProcBeginText = "оспаривании";
                        break;
                    }

                case "отмене":
                case "передаче частной жалобы в суд":
                    {
                        Message.Debtor.ProcBeginText = "отмене постановления по делу об административном правонарушении";
                        if (!debtor.Y)
                        {
                            Message.Debtor.ProcBeginText = "отмене определения о возбуждении дела об административном правонарушении";
                        }
                        break;
                    }

                case "отмене по делам об административных правонарушениях":
                    {
                        Message.Debtor.ProcBeginText = global::DataSync.ProcedureService.DescribeElrolorStatus(procedure, debtor).EnsureTrailingSuffix();
                        Message.Debtor.DeathDate = debtor.Cc() ? string.Empty : debtor.ah.ToShortDateString();
                        break;
                    }
            }

            Message.Manager = new global::Persistence.ManagerInfo2 { FullName = "в суде", Snils = manager.IsColumn31Null() ? string.Empty : this.FormatRegionAddress(manager.Column31), Inn = manager.IsColumn30Null() ? string.Empty : manager.Column30, Role = "в суде", PostAddress = "в суде", AdditionalInfoBySettings = BuildContactLines(procedure, manager) };
            string managerPatronymic = manager.IsColumn03Null() ? string.Empty : manager.Column03;
            string managerSurname = manager.IsColumn02Null() ? string.Empty : manager.Column02;
            string managerFirstName = manager.IsColumn04Null() ? string.Empty : manager.Column04;
            Message.Manager.FullName = global::AmaCore.TextUtils.FormatPersonName(managerSurname, managerFirstName, managerPatronymic);
            Message.Manager.Role = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, OBVEVO.Domain.Declension.Padezh.Ablative, true, false, true);
            Message.Manager.Role += "лицами, участвующими в деле (их представителями), направляются копии";
            Message.Manager.RoleDp = global::App.Data4.FoundationTextBuilder.GetDocumentText(procedure, OBVEVO.Domain.Declension.Padezh.Dative, false, false, true);
            if (manager.Column05)
            {
                Message.Manager.Role += "принятного соответствующего судебного акта.";
            }
            else
            {
                Message.Manager.Role += "sдела, но не позднее дня, следующего за днем принятия соответствующего судебного акта.";
            }
            Message.Manager.PostAddress = manager.IsColumn25Null() ? global::AmaCore.TextUtils.JoinWithSeparators(manager.Column07, manager.Column06, manager.Column08, manager.Column09) : manager.Column25;

            Message.ManagerSro = new global::Persistence.ManagerSroInfo { Title = manager.IsColumn16Null() ? global::AmaCore.TextUtils.DeclinePhrase(manager[global::App.Resources.StringTable.aME()].ToString(), OBVEVO.Domain.Declension.Padezh.Genitive) : global::DataAccess.DebtorRepository2.A(manager[global::App.Resources.StringTable.aME()].ToString(), OBVEVO.Domain.Declension.Padezh.Genitive), Inn = manager.IsColumn19Null() ? string.Empty : manager.Column19, Ogrn = manager.IsColumn20Null() ? string.Empty : manager.Column20, Address = manager.IsColumn18Null() ? string.Empty : manager.Column18 };

            Message.CourtCaseNumber = procedure.f;

            global::CreditorRegistry.BankContactCollection.ContactRow court = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).A[0];
            Message.Court = new global::Persistence.CourtInfo { Title = court.ad() ? string.Empty : court.b, AddressWithoutIndex = global::AmaCore.TextUtils.JoinParts(string.Empty, court.f, court.G, court.g, global::AmaCore.TextUtils.JoinMode.Standard), TitleRodPadezh = court.ad() ? string.Empty : global::AmaCore.TextUtils.DeclinePhrase(court.b, OBVEVO.Domain.Declension.Padezh.Genitive) };
            Message.BeginFoundation = new global::Persistence.BeginFoundationInfo { FoundationType = (global::App.Data4.RecordHelper.VoteResult2)procedure.ShortValue1, DocDate = procedure.DateValue1.ToShortDateString(), ResoluteDate = procedure.IsColumn36Null() ? string.Empty : procedure.DateValue13.ToShortDateString(), CourtNameGenitive = string.IsNullOrEmpty(procedure.am) ? string.Empty : global::AmaCore.TextUtils.DeclinePhrase(procedure.am, OBVEVO.Domain.Declension.Padezh.Genitive) };
            Message.AssignFoundation = new global::Persistence.AssignFoundationInfo { FoundationType = (global::App.Data4.RecordHelper.VoteResult2)procedure.ShortValue2, DocDate = procedure.Bl() ? string.Empty : procedure.DateValue3.ToShortDateString(), ResoluteDate = procedure.IsColumn37Null() ? string.Empty : procedure.DateValue14.ToShortDateString(), CourtNameGenitive = string.IsNullOrEmpty(procedure.aN) ? string.Empty : global::AmaCore.TextUtils.DeclinePhrase(procedure.aN, OBVEVO.Domain.Declension.Padezh.Genitive) };
            Message.RegistryClose = new global::Persistence.RegistryCloseInfo { Date = procedure.IsColumn17Null() ? string.Empty : procedure.DateValue10.ToShortDateString() };
            Message.NextSession = new global::Persistence.NextSessionInfo { Date = "в суде", Hours = "в суде", Minutes = "в суде", FullText = GetNextHearingDate(procedure) };

            if (!procedure.IsColumn04Null())
            {
                Message.NextSession.Date = procedure.DateValue6.ToShortDateString();
                Message.NextSession.Hours = procedure.DateValue6.Hour.ToString();
                Message.NextSession.Minutes = procedure.DateValue6.Minute.ToString();
                if (procedure.DateValue6.Hour > 0)
                {
                    Message.NextSession.Hours = procedure.DateValue6.Hour.ToString();
                }

                Message.NextSession.Minutes = procedure.DateValue6.Minute.ToString();
                if (procedure.DateValue6.Minute > 0)
                {
                    if (Message.NextSession.Minutes.Length == 1)
                    {
                        Message.NextSession.Minutes = "0" + Message.NextSession.Minutes;
                    }
                }
                else
                {
                    Message.NextSession.Minutes = "00";
                }
            }

            string result = Newtonsoft.Json.JsonConvert.SerializeObject(Message);
            return result;
        }

        public static string BuildContactLines(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure, global::CreditorRegistry.ManagerDataSet.ManagerRow manager)
        {
            OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings = global::App.Storage.EfrsbSettingsStore.FromRecord(procedure);
            var builder = new System.Text.StringBuilder();
            if (settings.ShowTelephoneAU)
            {
                builder.AppendWithSeparator(global::App.Efrsb.CreditorReport.MessageTextFormatter.FormatFirstField(manager));
            }

            if (settings.ShowFaxAU)
            {
                builder.AppendWithSeparator(global::App.Efrsb.CreditorReport.MessageTextFormatter.FormatSecondField(manager));
            }

            if (settings.ShowMobilePhoneAU)
            {
                builder.AppendWithSeparator(global::App.Efrsb.CreditorReport.MessageTextFormatter.FormatThirdField(manager));
            }

            if (settings.ShowEMailAU)
            {
                builder.AppendWithSeparator(global::App.Efrsb.CreditorReport.MessageTextFormatter.ResolveSubject(manager, procedure));
            }

            return builder.ToString();
        }

        public static string GetNextHearingDate(global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure)
        {
            OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings = global::App.Storage.EfrsbSettingsStore.FromRecord(procedure);
            if (settings.ShowDateNextCourtHearing)
            {
                return global::App.Efrsb.CreditorReport.MessageTextFormatter.BuildDecreeText(procedure, null);
            }

            return string.Empty;
        }

        public void SaveSettings(OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings)
        {
            _settings = settings;
            this.CurrentRecord.@as = settings.GetJson();
        }

        public void SetName(string path)
        {
            try
            {
                if (System.IO.File.Exists(path))
                {
                    System.Diagnostics.Process.Start(path);
                }
                else
                {
                    global::Persistence.HelpForm helpForm;
                    if (_procedures.A[0].Bf())
                    {
                        helpForm = new global::Persistence.HelpForm();
                    }
                    else
                    {
                        helpForm = new global::Persistence.HelpForm(_procedures.A[0].f);
                    }

                    helpForm.ShowDialog();
                }
            }
            catch (System.Exception ex)
            {
                Log.ErrorFormat("Открытие html-шаблона", ex);
            }
        }

        public void SetCode(string folderName)
        {
            if (string.IsNullOrEmpty(folderName))
            {
                return;
            }

            try
            {
                var builder = new System.Text.StringBuilder();
                builder.Append(global::AmaCore.AppConfig.k().FolderPath);
                builder.Append(@"\Log");
                builder.Append(folderName);
                global::AmaCore.ShellHelper.OpenWithShell(builder.ToString());
            }
            catch (System.Exception ex)
            {
                Log.ErrorFormat("Открытие папки с браузером", ex);
            }
        }

        public void SetDescription(string address)
        {
            try
            {
                var startInfo = new System.Diagnostics.ProcessStartInfo(_siteUrlPrefix + address) {
UseShellExecute = true };
                System.Diagnostics.Process.Start(startInfo);
            }
            catch (System.Exception ex)
            {
                Log.ErrorFormat("Открытие браузера", ex);
            }
        }

        public void SetNotes(string json)
        {
            try
            {
                global::Persistence.MessageInfo2 messageInfo = Newtonsoft.Json.JsonConvert.DeserializeObject<global::Persistence.MessageInfo2>(json);
                Message.Message = messageInfo;
                this.DialogResult = System.Windows.Forms.DialogResult.OK;
                this.Close();
            }
            catch (System.Exception ex)
            {
                Log.ErrorFormat("Извещение о текущих событиях js", ex);
                this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
                this.Close();
            }
        }

        public void Clear()
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }

        public bool IsValidKey(string question)
        {
            bool result = global::AmaCore.MessageDisplay.ConfirmYesNo(this, question);
            return result;
        }

        public bool IsEmpty()
        {
            OBVEVO.Domain.Efrsb.EfrsbMessageSettingsInfo settings = global::App.Storage.EfrsbSettingsStore.EditSettings(_procedureId, this.MessageSettings, this);
            _nameProvider.Register(global::App.Calendar2.DocumentCode.dk);
            if (settings == null)
            {
                return false;
            }
            else
            {
                this.SaveSettings(settings);
                return true;
            }
        }

        public void Sort()
        {
            if (!global::AmaCore.AppConfig.k().ShowMigrationNotice)
            {
                global::AmaCore.AppConfig.k().ShowMigrationNotice = global::App.Efrsb.CreditorReport.ChangeWarningDialog.ShowChangeWarning(this);
            }
        }

        public string Translate(string code)
        {
            System.Guid requestId = System.Guid.NewGuid();
            global::App.Core.DocumentMeta request = new global::App.Core.DocumentMeta(requestId, "CreateCourtDocPDFRTF", code, string.Empty);
            this.StartDocumentWorker(request);
            return requestId.ToString();
        }

        public string Normalize(string code)
        {
            System.Guid requestId = System.Guid.NewGuid();
            global::App.Core.DocumentMeta request = new global::App.Core.DocumentMeta(requestId, "CreateEFRSBMessage", code, string.Empty);
            this.StartDocumentWorker(request);
            return requestId.ToString();
        }

        public string Escape(string code)
        {
            System.Guid requestId = System.Guid.NewGuid();
            global::App.Core.DocumentMeta request = new global::App.Core.DocumentMeta(requestId, "CreateCourtDocPDFOODOI", code, string.Empty);
            this.StartDocumentWorker(request);
            return requestId.ToString();
        }

        public string Unescape(string code)
        {
            System.Guid requestId = System.Guid.NewGuid();
            global::App.Core.DocumentMeta request = new global::App.Core.DocumentMeta(requestId, "CreateCourtDocPDFOODOI_PC", code, string.Empty);
            this.StartDocumentWorker(request);
            return requestId.ToString();
        }

        public void Trim()
        {
            _nameProvider.Register(global::App.Calendar2.DocumentCode.aN);
        }

        System.ComponentModel.BackgroundWorker _worker;

        private void StartDocumentWorker(global::App.Core.DocumentMeta request)
        {
            _worker = new System.ComponentModel.BackgroundWorker();
            _worker.DoWork += new System.ComponentModel.DoWorkEventHandler(this.OnDocumentWorkerDoWork);
            _worker.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.OnDocumentWorkerCompleted);
            _worker.RunWorkerAsync(request);
        }

        private void OnDocumentWorkerDoWork(object sender, System.ComponentModel.DoWorkEventArgs args)
        {
            var request = (global::App.Core.DocumentMeta)args.Argument;
            var result = new global::App.Core.DocumentMeta(request.Identifier, request.Title, request.Path, string.Empty);
            string resultText = string.Empty;
            try
            {
                Invoke(new System.Action(() =>
                {
                    switch (request.Title)
                    {
                        case "CreateCourtDocPDFRTF":
                            {
                                string documentName;
                                string code = request.Path;
                                if (code == global::App.Resources.StringTable.bjp() || code == global::App.Resources.StringTable.Ewb() || code == global::App.Resources.StringTable.EwC() || code == global::App.Resources.StringTable.LocalText702() || code == global::App.Resources.StringTable.LocalText703() || code == global::App.Resources.StringTable.aiJ() || code == global::App.Resources.StringTable.Ewc() || code == global::App.Resources.StringTable.bqs())
                                {
                                    documentName = _nameProvider.GetName(_procedureId, global::App.Resources.StringTable.EwE());
                                }
                                else if (code == global::App.Resources.StringTable.WD() || code == global::App.Resources.StringTable.EwD())
                                {
                                    documentName = _nameProvider.GetName(_procedureId, global::App.Resources.StringTable.Ewe());
                                }
                                else if (code == global::App.Resources.StringTable.Ewd())
                                {
                                    documentName = _nameProvider.GetName(_procedureId, global::App.Resources.StringTable.EwF());
                                }
                                else
                                {
                                    documentName = _nameProvider.GetName(_procedureId);
                                }

                                resultText = string.IsNullOrEmpty(documentName) ? "НЕ УКАЗАНО" : documentName;
                                break;
                            }

                        case "CreateEFRSBMessage":
                            {
                                string documentName;
                                string code = request.Path;
                                if (code == global::App.Resources.StringTable.Ewf() || code == global::App.Resources.StringTable.EwG() || code == global::App.Resources.StringTable.Ewg() || code == global::App.Resources.StringTable.EwH() || code == global::App.Resources.StringTable.Ewh() || code == global::App.Resources.StringTable.EwI() || code == global::App.Resources.StringTable.Ewi())
                                {
                                    documentName = _nameProvider.GetDisplayName(_procedureId, global::App.Resources.StringTable.Ewj());
                                }
                                else if (code == global::App.Resources.StringTable.bmU())
                                {
                                    documentName = _nameProvider.GetDisplayName(_procedureId, global::App.Resources.StringTable.EwK());
                                }
                                else if (code == global::App.Resources.StringTable.EwJ())
                                {
                                    documentName = _nameProvider.GetDisplayName(_procedureId, global::App.Resources.StringTable.EwK());
                                    _nameProvider.Register(global::App.Calendar2.DocumentCode.dL);
                                }
                                else
                                {
                                    documentName = _nameProvider.GetDisplayName(_procedureId);
                                }

                                resultText = string.IsNullOrEmpty(documentName) ? "НЕ УКАЗАНО" : documentName;
                                break;
                            }

                        case "CreateCourtDocPDFOODOI":
                            {
                                if (Options.ShowWarning)
                                {
                                    global::AmaCore.MessageDisplay.ShowInformation(this, "Вы уже создали два документа, дальнейшее добавление документов невозможно!");
                                }
                                else
                                {
                                    string documentName;
                                    string code = request.Path;
                                    if (code == global::App.Resources.StringTable.EwL() || code == global::App.Resources.StringTable.Ewl() || code == global::App.Resources.StringTable.Dpc() || code == global::App.Resources.StringTable.EwM() || code == global::App.Resources.StringTable.Ewm() || code == global::App.Resources.StringTable.EwN())
                                    {
                                        documentName = _nameProvider.Format(_procedureId, global::App.Resources.StringTable.Ewj());
                                    }
                                    else if (code == global::App.Resources.StringTable.Ewn())
                                    {
                                        documentName = _nameProvider.Format(_procedureId, global::App.Resources.StringTable.Ewo());
                                    }
                                    else if (code == global::App.Resources.StringTable.EwO())
                                    {
                                        documentName = _nameProvider.Format(_procedureId, global::App.Resources.StringTable.EwP());
                                    }
                                    else
                                    {
                                        documentName = _nameProvider.Format(_procedureId, string.Empty);
                                    }

                                    resultText = string.IsNullOrEmpty(documentName) ? "НЕ УКАЗАНО" : documentName;
                                }

                                break;
                            }

                        case "CreateCourtDocPDFOODOI_PC":
                            {
                                string documentName = _nameProvider.FormatWithDefault(_procedureId, "No_ProtocolAcceptType_73, No_ProtocolAcceptType_74, No_ProtocolAcceptType_75");
                                resultText = string.IsNullOrEmpty(documentName) ? "НЕ УКАЗАНО" : documentName;
                                break;
                            }
                    }

                    result.Author = resultText;
                    args.Result = result;
                }));
            }
            catch (System.Exception ex)
            {
                Log.ErrorFormat($"Создание документа ", ex);
                result.Author = "Ошибка обработки данных";
                args.Result = result;
            }
        }

        private void OnDocumentWorkerCompleted(object sender, System.ComponentModel.RunWorkerCompletedEventArgs args)
        {
            try
            {
                global::App.Core.DocumentMeta result = (global::App.Core.DocumentMeta)args.Result;
                if (_browser.IsHandleCreated)
                {
                    global::Bankruptcy.Core.WebBrowserExtensions.InvokeScriptWithArgs(_browser, "documentIsCreated", new object[] { result.Identifier, result.Author });
                }
            }
            catch (System.Exception ex)
            {
                Log.ErrorFormat($"Результат события создания документа", ex);
            }

            ((System.ComponentModel.BackgroundWorker)sender).DoWork -= new System.ComponentModel.DoWorkEventHandler(this.OnDocumentWorkerDoWork);
            ((System.ComponentModel.BackgroundWorker)sender).RunWorkerCompleted -= new System.ComponentModel.RunWorkerCompletedEventHandler(this.OnDocumentWorkerCompleted);
            if (_worker == sender)
            {
                _worker = null;
            }
        }

        private void OnFormLoad(object sender, System.EventArgs args)
        {
            _browser.ObjectForScripting = this;
            _browser.Navigate(global::Bankruptcy.Core.AppPaths.ag());
        }

        #endregion

        #region Форматирование полей

        public class DialogOptions
        {
            public bool ShowWarning;
            public bool SkipConfirmation;
            public bool ShowDetails;
        }

        public readonly DialogOptions Options;

        readonly string _siteUrlPrefix;

        private string FormatRegionAddress(string text)
        {
            string formatted = text;
            string[] parts = text.Split(new char[] { ' ', '-' });
            if (System.Linq.Enumerable.Count(parts) == 4)
            {
                formatted = $"{parts[0]}-{parts[1]}-{parts[2]} {parts[3]}";
            }

            return formatted;
        }

        #endregion

        #region Методы Winform, переопределенные

        System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            _browser = new System.Windows.Forms.WebBrowser();
            this.SuspendLayout();
            _browser.Dock = System.Windows.Forms.DockStyle.Fill;
            _browser.Location = new System.Drawing.Point(0, 0);
            _browser.MinimumSize = new System.Drawing.Size(20, 20);
            _browser.Name = "wbEFRSBMessage";
            _browser.Size = new System.Drawing.Size(889, 646);
            _browser.TabIndex = 0;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(889, 646);
            this.Controls.Add(_browser);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "DataArriveForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Актуальные данные";
            this.Load += new System.EventHandler(this.OnFormLoad);
            this.ResumeLayout(false);
        }

        System.Windows.Forms.WebBrowser _browser;

        #endregion
    }
}
