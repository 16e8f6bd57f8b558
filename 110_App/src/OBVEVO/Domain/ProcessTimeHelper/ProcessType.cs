/*
 * Process kinds, each tagged with a ProcessTypeAttribute label, with values running from zero to
 * nine without gaps. The first five, zero to four, pass a label only. The data-collection
 * subkinds, five to nine, also pass DataCollection as a second attribute argument, which ties each
 * of them to that broader kind.
 */
namespace OBVEVO.Domain.ProcessTimeHelper
{
    public enum ProcessType
    {
        [ProcessTypeAttribute("Не указано")] None = 0,
        [ProcessTypeAttribute("Сбор данных")] DataCollection = 1,
        [ProcessTypeAttribute("Подготовка HTML-шаблона")] HtmlPreparing = 2,
        [ProcessTypeAttribute("Генерация в  Word")] WordGeneration = 3,
        [ProcessTypeAttribute("Обновление")] Updating = 4,

        [ProcessTypeAttribute("Cбор данных - формирования реестра", DataCollection)] RegistryInfoDataCollection = 5,
        [ProcessTypeAttribute("Сбор данных - текущие требования", DataCollection)] CurrentClaimsDataCollection = 6,
        [ProcessTypeAttribute("Сбор данных - требования кредиторов", DataCollection)] CreditorClaimsDataCollection = 7,
        [ProcessTypeAttribute("Сбор данных - данные должника", DataCollection)] DebtorDataCollection = 8,
        [ProcessTypeAttribute("Сбор данных - данные о мерах", DataCollection)] MeasureDataCollection = 9
    }
}
