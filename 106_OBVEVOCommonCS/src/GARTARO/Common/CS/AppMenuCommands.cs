/*
 * Names menu command strings for data export and import, grouped into nested sealed classes, with
 * import entries split further into universal Excel imports and standard forms. Each read-only
 * static property returns a fixed literal. No value repeats within this class or with any value in
 * AppCommands, so each string is unique across both classes.
 */
namespace GARTARO.Common.CS
{
    public sealed class AppMenuCommands
    {

        /// <summary>
        /// Every export value begins with ServiceExport, and ReportXml and ReportXmlN differ only
        /// by the trailing N.
        /// </summary>
        public sealed class Export
        {
            /// <summary>
            /// Контакты
            /// </summary>
            public static string Contacts
            {
                get { return "ServiceExportContact"; }
            }

            /// <summary>
            /// Процедуры
            /// </summary>
            public static string Procedure
            {
                get { return "ServiceExportProcedure"; }
            }

            /// <summary>
            /// Экспорт в XML
            /// </summary>
            public static string ReportXml
            {
                get { return "ServiceExportReportXML"; }
            }

            public static string ReportXmlN
            {
                get { return "ServiceExportReportXMLN"; }
            }

        }

        /// <summary>
        /// Import.Procedure gives ImportProcedure, a different text from Export.Procedure, so the
        /// same property name in the two groups never names the same command.
        /// </summary>
        public sealed class Import
        {
            /// <summary>
            /// Процедуры
            /// </summary>
            public static string Procedure
            {
                get { return "ImportProcedure"; }
            }

            /// <summary>
            /// These values begin with Import but not Service, and IncomeOutcome maps to
            /// ImportAccountTransactions rather than to a text built from its own name.
            /// </summary>
            public sealed class UniversalFromExcel
            {
                /// <summary>
                /// Активы
                /// </summary>
                public static string MassaObject
                {
                    get { return "ImportMassaObject"; }
                }

                /// <summary>
                /// НДС
                /// </summary>
                public static string MassaNDS
                {
                    get { return "ImportMassaNDS"; }
                }

                /// <summary>
                /// ДС
                /// </summary>
                public static string MassaCash
                {
                    get { return "ImportMassaCash"; }
                }

                /// <summary>
                /// Дебиторы
                /// </summary>
                public static string MassaDeptorsDebt
                {
                    get { return "ImportMassaDeptorsDebt"; }
                }

                /// <summary>
                /// Контакты
                /// </summary>
                public static string Contacts
                {
                    get { return "ImportContacts"; }
                }

                /// <summary>
                /// Вх/Исх ден. средства
                /// </summary>
                public static string IncomeOutcome
                {
                    get { return "ImportAccountTransactions"; }
                }
            }

            /// <summary>
            /// MassaObject here returns ServiceImportAssets, not the ImportMassaObject of
            /// UniversalFromExcel, so callers must pick the right class as well as the property.
            /// </summary>
            public sealed class StandartForms
            {
                /// <summary>
                /// Активы
                /// </summary>
                public static string MassaObject
                {
                    get { return "ServiceImportAssets"; }
                }

                /// <summary>
                /// Сведения о кредиторах
                /// </summary>
                public static string Creditors
                {
                    // Only this value ends in Excel, even though the UniversalFromExcel names
                    // carry no such word.
                    get { return "ServiceImportCreditorExcel"; }
                }
            }
        }

    }
}
