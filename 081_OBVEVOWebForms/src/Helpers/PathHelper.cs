using System.IO;
using System.Reflection;

namespace OBVEVO.WebForms.Helpers
{
    /// <summary>
    /// Every property rebuilds its path from ApplicationPath on each read. Nothing here checks that
    /// the file exists, so a missing page only shows when the browser tries to load it.
    /// </summary>
    public static class PathHelper
    {
        /// <summary>
        /// Uses the folder of the assembly that holds this class, not the working directory, so the
        /// pages are found even when the program starts from another folder. An assembly at
        /// C:\App\lib.dll gives C:\App.
        /// </summary>
        public static string ApplicationPath => Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

        /// <summary>
        /// Lies under FormsPath, e.g. C:\App\html/Forms\index.html. IndexHtmlPath below is a
        /// different file in the application folder itself.
        /// </summary>
        public static string Index =>
            Path.Combine(FormsPath, "index.html");

        /// <summary>
        /// Путь до CEF формы запроса в банк
        /// </summary>
        public static string DebtorBankPacketRequest => Path.Combine(FormsPath, "debtorBankPacketRequest.html");


        /// <summary>
        ///     Базовый индекс страницы для выбранного потока Поэлементно манипулируем группамии с ними работает Ядро
        /// </summary>
        public static string AssemblyIndex
        {
            get
            {
                // With ApplicationPath C:\App this gives
                // C:\App\html/Forms\Assembly/index.basic.html. The four Assembly pages share that
                // folder and differ only in the middle part of the file name.
                var tmpss = Path.Combine(FormsPath, "Assembly/index.basic.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }
        /// <summary>
        ///     Коммуникативный индекс страницы для выбранного потока Кнопки Далее и Назад
        /// </summary>
        public static string CommAssemblyIndex
        {
            get
            {
                // Same Assembly folder as AssemblyIndex; only the comm part of the name differs.
                var tmpss = Path.Combine(FormsPath, "Assembly/index.comm.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }
        /// <summary>
        ///     Рабочий индекс страницы для выбранного потока
        /// </summary>
        public static string AssmblyWorkerIndex
        {
            get
            {
                // Worker and developer are the other two of the four Assembly files, selected by
                // that middle part of the name.
                var tmpss = Path.Combine(FormsPath, "Assembly/index.worker.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }
        /// <summary>
        ///     Взаимодействование страниц разработчиков для выбранного потока
        /// </summary>
        public static string AssemblyDevelopersIndex
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, "Assembly/index.developer.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }
        /// <summary>
        ///     Стартовая форма Реестра
        /// </summary>
        public static string RegistryIndex
        {
            get
            {
                // Uses a backslash, while most pages here use forward slashes. Both load on
                // Windows, but two paths to one file may differ as text, so compare them as paths,
                // not as strings.
                var tmpss = Path.Combine(FormsPath, @"Registry\index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Лицевая бухгалтерия | Бухгалтерская карточка документа
        /// </summary>
        public static string FaPhysBancrDocIndexPath
        {
            get
            {
                // The three FA pages share one folder and differ only by the second part of the
                // name: doc, app, personParams.
                var tmpss = Path.Combine(FormsPath, "FA/index.doc.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }
        /// <summary>
        ///     Лицевая бухгалтерия | Изолированная операция с документами для физ. лиц
        /// </summary>
        public static string FaWebAppIndexPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, "FA/index.app.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }
        /// <summary>
        ///     Лицевая бухгалтерия | Параметры лица
        /// </summary>
        public static string FaPersonParamsIndexPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, "FA/index.personParams.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }
        /// <summary>
        ///     Стартовая форма Карточки физического лица
        /// </summary>
        public static string DebtorIndex
        {
            get
            {
                // Backslash form like RegistryIndex, giving C:\App\html/Forms\Debtors\index.html.
                var tmpss = Path.Combine(FormsPath, @"Debtors\index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }
        /// <summary>
        /// Пакет документов БФЛ
        /// </summary>
        public static string BankruptcyPetitionPhysicalPath
        {
            get
            {
                // The @ prefix changes nothing here, since the literal holds no backslash. It
                // matters only in the backslash paths such as RegistryIndex.
                var tmpss = Path.Combine(FormsPath, @"Bankrot/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Parent folder of FormsPath, e.g. C:\App\html. The Forms pages are resolved through
        /// FormsPath, not through this property.
        /// </summary>
        public static string HtmlPath => Path.Combine(ApplicationPath, "html");

        /// <summary>
        /// Заглушка в виду того что не все страницы пропилены
        /// для будущей генерации
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string GetPath(string path) => Path.Combine(FormsPath, path);

        /// <summary>
        /// Path.Combine does not normalise separators, so with ApplicationPath C:\App this yields
        /// C:\App\html/Forms. Windows accepts the mixed form.
        /// </summary>
        public static string FormsPath => Path.Combine(ApplicationPath, "html/Forms");

        /// <summary>
        ///     Стартовая форма программы
        /// </summary>
        public static string IndexHtmlPath
        {
            get
            {
                // Sits in the application folder itself, not under html, e.g. C:\App\index.html.
                // Index above is a different file under FormsPath.
                var tmpss = Path.Combine(ApplicationPath, "index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Получить путь до HTML-страницы
        /// </summary>
        /// <param name="htmlPath">Путь относиетельно папки HTML в папке приложения</param>
        /// <returns>Полный путь</returns>
        public static string GetHtmlPath(string htmlPath) => Path.Combine(ApplicationPath, htmlPath);

        /// <summary>
        ///     Стартовая форма Создание Нового дела
        /// </summary>
        public static string CreateProcedureHtmlPath
        {
            get
            {
                // The CreateProcedure folder holds four pages: default here, then select, exchange
                // and terms below.
                var tmpss = Path.Combine(FormsPath, @"CreateProcedure/index.default.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Стартовая форма Создание простого нового дела
        /// </summary>
        public static string FastCreateProcedureHtmlPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"CreateProcedure/index.select.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }
        /// <summary>
        ///     Стартовая форма Создание Нового дела на основе другого
        /// </summary>
        public static string ExchangeNewProcedureHtmlPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"CreateProcedure/index.exchange.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }
        /// <summary>
        ///     Стартовая форма Отчет о РТК
        /// </summary>
        public static string FormationRegisterCreditorsClaimsHtmlPath
        {
            get
            {
                // Sits directly in FormsPath, not in a subfolder:
                // C:\App\html/Forms\forReportAU.index.html.
                var tmpss = Path.Combine(FormsPath, @"forReportAU.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }


        /// <summary>
        ///     Стартовая форма Создание NewProcedure
        /// </summary>
        public static string TermsNewProcedureHtmlPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"CreateProcedure/index.terms.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Стартовая форма Массовое погашение ТР
        /// </summary>
        public static string MassRepaymentHtmlPath
        {
            get
            {
                // Two levels under Registry, beside the page of RegistryIndex:
                // C:\App\html/Forms\Registry\massRepayment\index.html.
                var tmpss = Path.Combine(FormsPath, @"Registry\massRepayment\index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Основная информаицонная страница по должнику
        /// </summary>
        public static string FormDebtorDebtRegister
        {
            get
            {
                // Flat name of the form name.index.html directly in FormsPath; the Form*
                // properties that follow use the same layout.
                return Path.Combine(FormsPath, "debtorDebtRegister.index.html");
            }
        }
        public static string FormDebtorDebtProps
        {
            get
            {
                return Path.Combine(FormsPath, "debtorDebtProps.index.html");
            }
        }

        /// <summary>
        ///     Страница по погашению
        /// </summary>
        public static string FormRepaymentDebtorDebt
        {
            get
            {
                return Path.Combine(FormsPath, "repaynmentDebtorDebt.index.html");
            }
        }


        /// <summary>
        ///     Страница по должнику детализации долга
        /// </summary>
        public static string FormDebtExact
        {
            get
            {
                return Path.Combine(FormsPath, "debtExact.index.html");
            }
        }

        /// <summary>
        ///     Страница по должнику детализации долга Начисления
        /// </summary>
        public static string FormDebtExactAdd
        {
            // debtExact, debtExactAdd and debtDeduct are separate files in the same folder, not
            // query variants of one page.
            get
            {
                return Path.Combine(FormsPath, "debtExactAdd.index.html");
            }
        }

        /// <summary>
        ///     Страница по должнику детализации долга Удержания
        /// </summary>
        public static string FormDebtDeduct
        {
            get
            {
                return Path.Combine(FormsPath, "debtDeduct.index.html");
            }
        }

        /// <summary>
        ///     Добавить платеж/возврат/війскать
        /// </summary>
        public static string FormAddRepayment
        {
            get
            {
                return Path.Combine(FormsPath, "addRepayment.index.html");
            }
        }

        /// <summary>
        ///     Список должников (добавить доход)
        /// </summary>
        public static string FormListDebtorsDebtForIncome
        {
            get
            {
                return Path.Combine(FormsPath, "listDebtorsForIncome.index.html");
            }
        }

        public static string FormSubsidiaryMain
        {
            get
            {
                return Path.Combine(FormsPath, "subsidiaryMain.index.html");
            }
        }

        public static string FormLivingWageMain
        {
            get
            {
                return Path.Combine(FormsPath, "livingWage.index.html");
            }
        }

        public static string FormLivingWageMainEditRegion
        {
            get
            {
                return Path.Combine(FormsPath, "livingWageEditRegion.index.html");
            }
        }

        /// <summary>
        ///     Параметры безопасности
        /// </summary>
        public static string FormSecuritySettings
        {
            get
            {
                return Path.Combine(FormsPath, "securitySetting.index.html");
            }
        }

        /// <summary>
        ///     Страница по должнику раздела доход
        /// </summary>
        public static string FormDebtorIncomeHtmlPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"debtorIncomeProps.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Путь до html формы запроса в банк
        /// </summary>
        public static string PacketRequestHtmlPath
        {
            get
            {
                // A folder page, separate from the flat debtorBankPacketRequest.html file that
                // DebtorBankPacketRequest points to.
                var tmpss = Path.Combine(FormsPath, @"PacketRequest/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Путь до html формы электронных торгов
        /// </summary>
        public static string BiddingHtmlPath
        {
            get
            {
                // Folder pages of the form Name/index.html; GetPath with the same relative text
                // gives the identical string.
                var tmpss = Path.Combine(FormsPath, @"Biddings/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Раздел планирование
        /// </summary>
        public static string PlanningSectionPath
        {
            get
            {
                return Path.Combine(FormsPath, "planningSection.index.html");
            }
        }

        /// <summary>
        ///     Диспетчерские задачи Список задач
        /// </summary>
        public static string ManagerTaskListHtmlPath
        {
            get
            {
                // Both ManagerTask pages share that folder and are told apart by tasklist and
                // taskprops.
                var tmpss = Path.Combine(FormsPath, @"ManagerTask/index.tasklist.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Диспетчерские задачи Редактирование задачи
        /// </summary>
        public static string ManagerTaskPropsHtmlPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"ManagerTask/index.taskprops.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     page to docs actions by court (search)
        /// </summary>
        public static string CourtDocsHtmlPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"CourtDocs/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     page to imp/exp score
        /// </summary>
        public static string DataExchangeHtmlPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"DataExchange/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы создания операции доход для сплошных потоков
        /// </summary>
        public static string AccountTransactionIncomePath
        {
            get
            {
                // The three Accounts pages differ only by the last part of the name: income,
                // outcome, transfer.
                var tmpss = Path.Combine(FormsPath, @"Accounts/index.income.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы создания операции расход для сплошных потоков
        /// </summary>
        public static string AccountTransactionOutcomePath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"Accounts/index.outcome.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы создания операции перемещение для сплошных потоков
        /// </summary>
        public static string AccountTransactionTransferPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"Accounts/index.transfer.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы создания банковской комиссии для сплошных потоков
        /// </summary>
        public static string AccountBankCommissionPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"Account/index.bankcomm.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы поиска управляющего
        /// </summary>
        public static string ManagerSearchIndexPath
        {
            get
            {
                // Each ManagerSearch page lives in its own subfolder with an index.html, so the
                // subfolder name alone selects the page.
                var tmpss = Path.Combine(FormsPath, @"ManagerSearch/registration/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы добавления управяющего
        /// </summary>
        public static string AdditionManagerIndexPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"ManagerSearch/addition_manager/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы истечения пробного периода
        /// </summary>
        public static string TrialExpiredIndexPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"ManagerSearch/trial_expired/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы истечения подписки
        /// </summary>
        public static string SubscriptionExpiredIndexPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"ManagerSearch/subscription_expired/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы блокированого раздела
        /// </summary>
        public static string BlockingWorkplaceIndexPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"ManagerSearch/blocking_workplace/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до уведомлений диспетчера
        /// </summary>
        public static string WorkersNotificationPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"WorkersNotification/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы свойств третьего лица
        /// </summary>
        public static string DebtorCardPropsIndexPath
        {
            get
            {
                // Three levels deep:
                // C:\App\html/Forms\Debtors\bankcardprops\index.bankcardprops.release.html.
                var tmpss = Path.Combine(FormsPath, @"Debtors\bankcardprops\index.bankcardprops.release.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до вкладки "Имущество должника"
        /// </summary>
        public static string BankruptEstateIndexPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"bankruptEstate.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     page for report preview
        /// </summary>
        public static string ManagerReportPreviewIndexPath
        {
            get
            {
                // Preview, personal preview and attached-docs pages are three separate files
                // directly in FormsPath.
                var tmpss = Path.Combine(FormsPath, @"managerReportPreview.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     page for report preview in page format
        /// </summary>
        public static string ManagerReportPreviewPersonalIndexPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"managerReportPreviewPersonal.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     page for attached docs preview
        /// </summary>
        public static string ManagerReportAttachedDocsIndexPath
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"managerReport.attachedDocs.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Путь до формы свойств специфических операций КД
        /// </summary>
        public static string ManagerProcedureProps
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"procedureProps.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }

        }

        /// <summary>
        ///     Путь до формы передачи КД, возвращения и перевода
        /// </summary>
        public static string ManagerProcedureMove
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"procedureMove.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }

        }

        /// <summary>
        ///     Путь до формы ввода адреса без заголовка
        /// </summary>
        public static string AddressIndex
        {
            get
            {
                // AddressForm below points to a separate file, addressFormContainer.index.html.
                var tmpss = Path.Combine(FormsPath, @"address.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Путь до формы ввода реквизитов счёта должника
        /// </summary>
        public static string DebtorAccountPropsIndex
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"debtorAccountProps.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        public static string AccountPropsIndex
        {
            get
            {
                // A separate file from debtorAccountProps.index.html, which
                // DebtorAccountPropsIndex uses.
                var tmpss = Path.Combine(FormsPath, @"accountProps.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Путь до формы работы с инфо о сделках.
        /// </summary>
        public static string DealsIndex
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"Deals/index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Путь до формы ввод реквизитов собственного подразделения
        /// </summary>
        public static string WorkersPropsIndex
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"workersProps.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Путь до формы ввод реквизитов получателей
        /// </summary>
        public static string RecipientsPropsIndex
        {
            get
            {
                var tmpss = Path.Combine(FormsPath, @"recipientsProps.index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        ///     Путь до формы подготовки сообщения Федресурса
        /// </summary>
        public static string FedresursMessagePreparePath
        {
            get
            {
                return Path.Combine(FormsPath, "fedresursMessagePrepare.index.html");
            }
        }

        /// <summary>
        ///     Путь до формы свойств колонтитула и образца подписи управляющего
        /// </summary>
        public static string DocumentHeaderPreviewPath
        {
            get
            {
                return Path.Combine(FormsPath, "documentHeaderPreview.index.html");
            }
        }

        /// <summary>
        ///     Путь до страницы раздела "Имущество должника"
        /// </summary>
        public static string PersonalPropertySection
        {
            get
            {
                return Path.Combine(FormsPath, "personalProperty.index.html");
            }
        }

        public static string MailsSection
        {
            get
            {
                return Path.Combine(FormsPath, "mails.section.index.html");

            }
        }

        /// <summary>
        ///     Путь до формы свойств экспорта в excel
        /// </summary>
        public static string ExportExcelProps
        {
            get
            {
                return Path.Combine(FormsPath, "exportExcelProps.index.html");
            }
        }

        /// <summary>
        ///     Путь до формы истории приостановления/возобновления процедуры
        /// </summary>
        public static string ProcedureContinueHistory
        {
            get
            {
                // The query string stays in the returned text:
                // C:\App\html/Forms\procedureContinueHistory.index.html?page=mainForm. It is a
                // browser location, not a file name, so File.Exists on it returns false.
                return Path.Combine(FormsPath, "procedureContinueHistory.index.html?page=mainForm");
            }
        }

        /// <summary>
        ///     Путь до формы диалога внесения нового уведения возобновления процедуры
        /// </summary>
        public static string AddProcedureContinueDateDialog
        {
            get
            {
                // Same file as ProcedureContinueHistory, differing only in the page parameter, so
                // a rename of the file must change both.
                return Path.Combine(FormsPath, "procedureContinueHistory.index.html?page=addProcedureContinueDate");
            }
        }

        /// <summary>
        /// Путь до формы уведомления собраний
        /// </summary>
        public static string CreditorMeetingNotification
        {
            get
            {
                // Backslash path like RegistryIndex:
                // C:\App\html/Forms\MeetingNotification\index.html.
                var tmpss = Path.Combine(FormsPath, @"MeetingNotification\index.html");
                if (!string.IsNullOrEmpty(tmpss)) return tmpss;
                return string.Empty;
            }
        }

        /// <summary>
        /// Путь до формы адресов
        /// </summary>
        public static string AddressForm
        {
            get
            {
                return Path.Combine(FormsPath, "addressFormContainer.index.html");
            }
        }

        /// <summary>
        /// Путь до формы паспортных данных
        /// </summary>
        public static string PassportPropsForm
        {
            get
            {
                return Path.Combine(FormsPath, "passportProps.index.html");
            }
        }

        public static string CreditorsNotificationForm
        {
            get
            {
                return Path.Combine(FormsPath, "creditorsNotification.index.html");
            }
        }

        public static string MaintenanceIndex
        {
            get
            {
                return Path.Combine(FormsPath, "maintenance.index.html");
            }
        }

        public static string ImportDebtorAccounts
        {
            get
            {
                return Path.Combine(FormsPath, "importDebtorAccounts.index.html");
            }
        }

        public static string PremiseProps
        {
            get
            {
                return Path.Combine(FormsPath, "premiseProps.index.html");
            }
        }

        public static string RegistryOwner
        {
            get
            {
                return Path.Combine(FormsPath, "registryOwner.index.html");
            }
        }
    }
}
