using GARTARO.MonitoringProcedures.CreditorClaim.Models;
using System;
using System.Collections.Generic;

namespace GARTARO.MonitoringProcedures.CreditorClaim.Interfaces
{
    /// <summary>
    /// Data access for the creditor claims tab, internal to this assembly. Every read takes a
    /// QueryInfo, so counts and lists agree only when built from the same query object.
    /// GetItemsTotalCount returns a long and is separate from GetTabItems, so the total stays
    /// available when the list holds only part of the rows. GetCountAboutReceiving counts claims
    /// left out of the register for the listed reasons, and its result decides whether the
    /// receiving explanation is worth opening. GetCountAboutInclusion does the same for claims with
    /// a closed offer that were kept out of the second issue. SetDeniedInclusionInRegister writes a
    /// mark on a single claim, so the list and both counts should be read again afterwards.
    /// GetTotalListClaimId chooses its source through the flag: true reads the register and false
    /// reads the selection, and mixing these up gives a different set of identifiers.
    /// </summary>
    internal interface IDAOCreditorClaimTab
    {
        /// <summary>
        /// Получить информацию о требованиях кредиторов.
        /// </summary>
        /// <param name="query">Информация о условиях поиска.</param>
        /// <returns>Возвращает информацию о требованиях кредиторов.</returns>
        List<TabItemInfo> GetTabItems(QueryInfo query);
        /// <summary>
        /// Получить общее количество требований кредиторов.
        /// </summary>
        /// <param name="query">Информация о условиях поиска.</param>
        /// <returns>Возвращает кол-во требований кредиторов.</returns>

        long GetItemsTotalCount(QueryInfo query);

        /// <summary>
        /// Получить кол-во требований кредиторов, которые не попали в реестр,
        /// по указанным ниже причинам:
        /// <list type="bullet">
        /// <item>
        /// <description>
        /// заявленный размер требований кредитора
        /// (обязательств из банковской гарантии) превышает 10% стоимости
        /// чистых активов фонда.
        /// </description>
        /// </item>
        /// <item>
        /// <description>
        /// размер вознаграждения более 0,5% размера требований кредиторов.
        /// </description>
        /// </item>
        /// <item>
        /// <description>
        /// размер вознаграждения, вытекающий из условий о вознаграждении
        /// в размере более 5% от размера требований кредиторов.
        /// </description>
        /// </item>
        /// <item>
        /// <description>
        /// из-за нулевого количества публикаций в расширенном КДС.
        /// </description>
        /// </item>
        /// <item>
        /// <description>
        /// при создании требования кредитора в выборке РТК
        /// был определен идентификатор залога, но он отсутствует в справочнике залогов.
        /// </description>
        /// </item>
        /// </list>        
        /// </summary>
        /// <param name="query">Информация о условиях поиска.</param>
        /// <returns>Возвращает кол-во требований кредиторов, которые не попали
        /// в реестр.</returns>
        long GetCountAboutReceiving(QueryInfo query);

        /// <summary>
        /// Получить кол-во требований кредиторов, по которым закрыта оферта, и
        /// которые не были включены во второй выпуск ЭПВ в соответствии с письмом.
        /// </summary>
        /// <param name="query">Информация о условиях поиска.</param>
        /// <returns>Возвращает кол-во требований кредиторов, по которым
        /// закрыта оферта, и которые не были включены во второй выпуск ЭПВ.
        /// </returns>
        long GetCountAboutInclusion(QueryInfo query);

        /// <summary>
        /// Пометить требование кредитора как не включенное во второй выпуск
        /// ЭПВ на основании совпадения реквизитов с письмом.
        /// </summary>
        /// <param name="claimId">Идентификатор требования кредитора.</param>
        void SetDeniedInclusionInRegister(Guid claimId);

        /// <summary>
        /// Получить идентификаторы всех требований кредиторов из реестра или выборки.
        /// </summary>
        /// <param name="query">Информация о условиях поиска.</param>
        /// <param name="isCreditorsDemandRegistered">
        /// Истина - требования кредиторов из реестра,
        /// Ложь - требования кредиторов из выборки.
        /// </param>
        /// <returns>Возвращает идентификаторы всех требований кредиторов.</returns>
        List<Guid> GetTotalListClaimId(QueryInfo query, bool isCreditorsDemandRegistered);

        /// <summary>
        /// Получение информации о требовании кредитора.
        /// </summary>
        /// <param name="query">Информация о условиях поиска.</param>
        /// <param name="claimId">Идентификатор требования кредитора.</param>
        /// <returns>Информация о требовании кредитора</returns>
        TabItemInfo GetTabItem(QueryInfo query, Guid claimId);
    }
}
