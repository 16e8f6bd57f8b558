namespace OBVEVO.CaseBook.DatamartExport.Xml.ReportPreviewModels.CurrentCreditorData
{
    /// <summary>
    /// Информация для превью отчета реестр требований кредиторов.
    /// </summary>
    /// <seealso cref="AMA.CaseBook.Xml.Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип" />
    public class Информация_для_превью_отчета_реестр_требований_кредиторов : OBVEVO.DataExchange.Xml.Оперативно_рабочая_информация_о_требованиях_кредиторов_Тип
    {
        /// <summary>
        /// Данные о формировании реестра требований кредиторов
        /// </summary>
        public CreditorRegistryClaimsFormation CreditorRegistryClaimsFormation{ get; set; }

        /// <summary>
        /// Данные о требованиях кредиторов
        /// </summary>
        public CreditorRegistryClaims[] CreditorRegistryClaims { get; set; }
    }
}
