/*
 * Static helpers that prepare application data for EFRSB messages. They map message titles,
 * single-character form codes and court decision codes to MessageType and ArbitralDecreeType
 * values. They also turn those values back into JSON strings or file titles, and build JSON or
 * text fragments from procedure, manager, contact and claim rows. The class holds no fields, so
 * its methods can be called in any order. Several methods call one another: the title lookup feeds
 * GetMessageType(MessageType), and the region time-zone lookup feeds the EFRSB time-zone
 * description. Many lookups return an empty string, None or ArbitralDecreeEmpty for unknown or
 * missing input instead of throwing.
 */
using GARTARO.NameDeclension.Core;
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using OBVEVO.Domain.Declension;
using GARTARO.Settings;
using App.Declension.Extensions;
using Interop.Elrolor.Controller.CreditorClaim;
using Interop.Elrolor.Model;
using Interop.Elrolor.Model.CreditorClaim;

namespace Interop.Elrolor.Controller
{
    /// <summary>
    ///     Контроллер ЕФРСБ для отправки\получения сообщений и других фукции ЕФРСБ
    /// </summary>
    public class ControllerEFRSB
    {
        #region Public Properties

        /// <summary>
        ///     Является ли новой версия интерфейса ЕФРСБ
        /// </summary>
        public static bool IsNewEFRSB => CommonSettings.AMASettings.EfrsbUiVersion > 2;

        #endregion

        #region Public Methods

        /// <summary>
        ///     Метод получения Json 
        /// </summary>
        /// <param name="messageType">Тип сообщения</param>
        /// <returns>Строку с Json</returns>
        public static string GetMessageType(MessageType messageType)
        {
            // For None the method returns an empty string without building a MessageModel; any
            // other value is wrapped in a MessageModel and its GetJson output returned, and the
            // title-based overload below relies on this for every title it recognises.
            return messageType == MessageType.None ? string.Empty : new MessageModel(messageType).GetJson();
        }
        
        /// <summary>
        /// Получение типа сообщения из Json
        /// </summary>
        /// <param name="json">Строка с JSON файлом</param>
        /// <returns>Тип ЕФРСБ сообщения</returns>
        public static MessageType GetMessageTypeFromJson(string json)
        {
            // Every exception inside is swallowed and reported as None, including invalid JSON
            // from JObject.Parse and a missing "messageType" key, where the JObject indexer yields
            // null and the ToString call on it throws.
            try
            {
                // Null or empty input returns None before any parsing is attempted.
                if (string.IsNullOrEmpty(json))
                {
                    return MessageType.None;
                }
                var jsonObject = JObject.Parse(json);
                // No initial value is needed because Enum.TryParse assigns the out parameter
                // whether or not parsing succeeds.
                MessageType messageType;
                // The TryParse result is ignored: when the text is not a member name, messageType
                // holds the enum's default value and that is what gets returned. Numeric text such
                // as "5" also parses, giving the value 5 cast to MessageType even if no member has
                // it.
                Enum.TryParse(jsonObject["messageType"].ToString(), out messageType);
                return messageType;
            }
            catch (Exception)
            {
                // The catch makes this method never throw, so a caller cannot tell malformed JSON
                // from a genuine None.
                return MessageType.None;
            }
        }

        /// <summary>
        ///     Метод получения Json 
        /// </summary>
        /// <param name="message">Тип сообщения, как текст</param>
        /// <returns>Строку с Json</returns>
        public static string GetMessageType(string message)
        {
            // Matching is exact and case-sensitive, so a title with different spacing or case
            // falls to the default. The nine procedure and manager titles in the first group all
            // share ArbitralDecree, and each other title has its own type. Example: "Сообщение о
            // собрании кредиторов", which GetFileNameToSave also produces for Meeting2, maps back
            // to Meeting2 here.
            switch (message)
            {
                case "Сообщение о введении процедуры":
                case "Сообщение о продлении процедуры":
                case "Сообщение об утверждении АУ":
                case "Сообщение о судебном акте":
                case "Сообщение о завершении процедуры":
                case "Сообщение о неприменении правил об освобождении":
                case "Сообщение о прекращении производства по делу":
                case "Сообщения об отстранении арбитражного управляющего":
                case "Сообщения об освобождении арбитражного управляющего":
                    // All nine titles above produce the same JSON, so the specific court act
                    // cannot be recovered from the result.
                    return GetMessageType(MessageType.ArbitralDecree);

                case "Сообщение о проведении торгов":
                    return GetMessageType(MessageType.Auction2);
                case "Сообщение о собрании кредиторов":
                    return GetMessageType(MessageType.Meeting2);
                case "Сообщение о результате проведения СК":
                    return GetMessageType(MessageType.MeetingResult);
                case "Уведомление о проведении комитета кредиторов":
                    return GetMessageType(MessageType.Committee2);
                case "Сообщение о результатах проведения комитета кредиторов":
                    return GetMessageType(MessageType.CommitteeResult);
                case "Уведомление о получении требования кредитора":
                    return GetMessageType(MessageType.ReceivingCreditorDemand2);
                case "Уведомление о проведении собрания работников, бывших работников должника":
                    return GetMessageType(MessageType.MeetingWorker2);
                case "Сведения о решениях, принятых собранием работников, бывших работников должника":
                    return GetMessageType(MessageType.MeetingWorkerResult);
                case "Отчет оценщика об оценке имущества должника":
                    return GetMessageType(MessageType.AssessmentReport);
                case "Сообщение о праве кредитора выбрать способ распоряжения правом требования о привлечении к субсидиарной ответственности":
                    return GetMessageType(MessageType.CreditorChoiceRightSubsidiary);
                case "Сообщение о праве кредитора изменить способ распоряжения правом требования о привлечении к субсидиарной ответственности":
                    return GetMessageType(MessageType.ChangeCreditorChoiceRightSubsidiary);
                case "Уведомление о проведении собрания участников строительства":
                    return GetMessageType(MessageType.MeetingParticipantsBuilding2);
                case "Сообщение о результатах проведения собрания участников строительства":
                    return GetMessageType(MessageType.MeetingPartBuildResult);
                case "Сведения о результатах инвентаризации имущества должника":
                    return GetMessageType(MessageType.PropertyInventoryResult);
                case "Сообщение о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства":
                    return GetMessageType(MessageType.DeliberateBankruptcy);
                // Unlisted titles, including null, give an empty string rather than JSON.
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        ///     Метод определения типа сообщения ЕФРСБ по заголовку формы в AMA
        /// </summary>
        /// <param name="message">Заголовок формы в AMA</param>
        /// <returns>Тип сообщения по ЕФРСБ</returns>
        public static MessageType GetMessageTypeFromForm(string message)
        {
            // Each case is a one-character string, and look-alike Latin and Cyrillic letters are
            // separate cases. The Latin "a" gives ArbitralDecree while the Cyrillic "а" further
            // down gives DeliberateBankruptcy, and a duplicate label would not compile, so the two
            // must differ.
            switch (message)
            {
                case "a":
                    return MessageType.ArbitralDecree;
                case "t":
                    return MessageType.ReceivingCreditorDemand2;
                case "f":
                    return MessageType.Other;
                case "l":
                    return MessageType.Annul;
                case ".":
                    return MessageType.ApplicationReviewCourtDecision;
                case ",":
                    return MessageType.ChangeCreditorChoiceRightSubsidiary;
                case "*":
                    return MessageType.CreditorsDemandRegistered;
                case "B":
                    return MessageType.Rebuttal;
                case "E":
                    return MessageType.DisqualificationArbitrationManager2;
                case "c":
                    return MessageType.Meeting2;
                case "d":
                    return MessageType.MeetingResult;
                case "q":
                    return MessageType.Committee2;
                case "r":
                    return MessageType.CommitteeResult;
                case "z":
                    return MessageType.CourtAcceptanceStatement;
                case "6":
                    return MessageType.MeetingParticipantsBuilding2;
                case "7":
                    return MessageType.MeetingPartBuildResult;
                case "8":
                    return MessageType.PartBuildMonetaryClaim;
                // This "т" is a different character from the "t" that maps to
                // ReceivingCreditorDemand2 above.
                case "т":
                    return MessageType.TransferOwnershipRealEstate;
                case "m":
                    return MessageType.PropertyInventoryResult;
                case "n":
                    return MessageType.AssessmentReport;
                case "0":
                    return MessageType.TransferInsurancePortfolio;
                case "1":
                    return MessageType.BankOpenAccountDebtor;
                case "b":
                    return MessageType.Auction2;
                case "e":
                    return MessageType.TradeResult;
                case "s":
                    return MessageType.SaleOrderPledgedProperty2;
                case "у":
                    return MessageType.CancelAuctionTradeResult;
                case "х":
                    return MessageType.ChangeAuction2;
                case "p":
                    return MessageType.SaleContractResult2;
                case "3":
                    return MessageType.RightUnsoldAsset;
                case "2":      
                    return MessageType.ProcedureGrantingIndemnity;
                case "Z":
                    return MessageType.CourseOfSalePersonProperty;
                case "о":
                    return MessageType.MeetingWorker2;
                case "п":
                    return MessageType.MeetingWorkerResult;
                case "з":
                    return MessageType.DealInvalid2;
                // "й" and "I" are the only two codes in this switch that share a result.
                case "й":
                case "I":
                    return MessageType.DealInvalidResult2;
                case "ё":
                    return MessageType.ActPersonDamages;
                case "ж":
                    return MessageType.ActReviewPersonDamages;
                case "C":
                    return MessageType.CreditorChoiceRightSubsidiary;
                case "D":
                    return MessageType.AccessionDeclarationSubsidiary;
                case "=":
                    return MessageType.PersonResponsibilityDeclaration;
                case "/":
                    return MessageType.PersonResponsibilityResult;
                case "g":
                    return MessageType.AppointAdministration;
                case "б":   
                    return MessageType.IntentionCreditOrg;
                case "в":
                    return MessageType.LiabilitiesCreditOrg;
                case "г":
                    return MessageType.PerformanceCreditOrg;
                case "щ":
                    return MessageType.EstimatesCurrentExpenses;
                case "ъ": 
                    return MessageType.OrderAndTimingCalculations;
                case "G": 
                    return MessageType.ChangeEstimatesCurrentExpenses;
                case "ы": 
                    return MessageType.InformationAboutBankruptcy;
                case "ь": 
                    return MessageType.EstimatesAndUnsoldAssets;
                case "э": 
                    return MessageType.RemainingAssetsAndRight;
                case "9": 
                    return MessageType.StartSettlement;
                case "A": 
                    return MessageType.ProcessInventoryDebtor;
                case "р": 
                    return MessageType.ViewDraftRestructuringPlan;
                case "с": 
                    return MessageType.ViewExecRestructuringPlan;
                case "а": 
                    return MessageType.DeliberateBankruptcy;
                case "ф": 
                    return MessageType.CancelDeliberateBankruptcy;
                case "ц": 
                    return MessageType.ChangeDeliberateBankruptcy;
                // Unknown codes, longer strings and null all give None.
                default:
                    return MessageType.None;
            }
        }

        /// <summary>
        ///     Метод преобразует судебный акт к типу судебного акта для ЕФРСБ
        /// </summary>
        /// <param name="messageType">Тип сообщения</param>
        /// <param name="decisionType">Тип судебного акта</param>
        /// <param name="isPhysical">Физическое лицо или нет</param>
        /// <returns></returns>
        public static ArbitralDecreeType GetJudicialActEFRSB(MessageType messageType, string decisionType, bool isPhysical)
        {
            // Only ArbitralDecree messages carry a court act type; for any other message type the
            // decision code is ignored and None is returned, unlike the ArbitralDecreeEmpty given
            // for an unrecognised code.
            return messageType == MessageType.ArbitralDecree ? GetJudicialActEFRSB(decisionType, isPhysical) : ArbitralDecreeType.None;
        }

        /// <summary>
        ///     Метод преобразует судебный акт к типу судебного акта для ЕФРСБ
        /// </summary>
        /// <param name="arbitralDecree">Тип судебного акта</param>
        /// <param name="isPhysical">Физическое лицо или нет</param>
        /// <returns></returns>
        public static ArbitralDecreeType GetJudicialActEFRSB(string arbitralDecree, bool isPhysical)
        {
            // Null or empty input gives None, while a non-empty unrecognised code gives
            // ArbitralDecreeEmpty, so the two outcomes stay distinguishable.
            if (string.IsNullOrEmpty(arbitralDecree))
            {
                return ArbitralDecreeType.None;
            }

            // Matching runs in three stages. This first switch holds codes valid for anyone, and
            // the default branch adds codes valid only for a physical person. The switch after it
            // is reached only when isPhysical is false, because a physical person's unmatched code
            // returns from inside the default branch.
            switch (arbitralDecree)
            {
                case "29":
                    return ArbitralDecreeType.ArbitralDecree29;
                case "30":
                    return ArbitralDecreeType.ArbitralDecree30;
                case "31":
                    return ArbitralDecreeType.ArbitralDecree31;
                case "28":
                    return ArbitralDecreeType.ArbitralDecree28;
                case "3":
                    return ArbitralDecreeType.ArbitralDecree3;
                case "4":
                    return ArbitralDecreeType.ArbitralDecree4;
                case "8":
                    return ArbitralDecreeType.ArbitralDecree8;
                case "6":
                    return ArbitralDecreeType.ArbitralDecree6;
                case "22":
                    return ArbitralDecreeType.ArbitralDecree22;
                case "23":
                    return ArbitralDecreeType.ArbitralDecree23;
                case "17":
                    return ArbitralDecreeType.ArbitralDecree17;
                case "12":
                    return ArbitralDecreeType.ArbitralDecree12;
                default:
                    // Example: "18" with isPhysical true gives ArbitralDecree18, but with false it
                    // breaks out here, matches nothing in the following switch and ends as
                    // ArbitralDecreeEmpty.
                    if (isPhysical) //только для физ.лица
                    {
                        switch (arbitralDecree)
                        {
                            case "18":
                                return ArbitralDecreeType.ArbitralDecree18;
                            case "20":
                                return ArbitralDecreeType.ArbitralDecree20;
                            case "21":
                                return ArbitralDecreeType.ArbitralDecree21;
                            case "19":
                                return ArbitralDecreeType.ArbitralDecree19;
                            case "24":
                                return ArbitralDecreeType.ArbitralDecree24;
                            case "25":
                                return ArbitralDecreeType.ArbitralDecree25;
                        }
                        // For a physical person the lookup stops here with ArbitralDecreeEmpty;
                        // the switch below is not consulted.
                        return ArbitralDecreeType.ArbitralDecreeEmpty;
                    }
                    // Leaving the outer switch hands non-physical codes to the second lookup.
                    break;
            }
            // Example: "11" with isPhysical false reaches this switch and gives ArbitralDecree11.
            switch (arbitralDecree)
            {
                case "11":
                    return ArbitralDecreeType.ArbitralDecree11;
                case "1":
                    return ArbitralDecreeType.ArbitralDecree1;
                case "9":
                    return ArbitralDecreeType.ArbitralDecree9;
                case "7":
                    return ArbitralDecreeType.ArbitralDecree7;
                case "10":
                    return ArbitralDecreeType.ArbitralDecree10;
                case "26":
                    return ArbitralDecreeType.ArbitralDecree26;
                case "27":
                    return ArbitralDecreeType.ArbitralDecree27;
            }
            // Non-empty codes matched by no stage, such as "5", give ArbitralDecreeEmpty.
            return ArbitralDecreeType.ArbitralDecreeEmpty;
        }

        /// <summary>
        ///     Возвращает строку с модель с регионом
        /// </summary>
        /// <param name="manProcRow">Данные по процедуре</param>
        /// <returns>Строка с модель с регионом</returns>
        public static string GetRegionModel(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // The region is looked up from the procedure row through RegionAddressHelper, and
            // whatever that returns goes to the RegionInfo overload unchanged.
            return GetRegionModel(RegionAddressHelper.GetRegionInfo(manProcRow));
        }

        /// <summary>
        ///     Возвращает строку с модель с регионом
        /// </summary>
        /// <param name="regionInfo">Информация по региону</param>
        /// <returns>Строка с модель с регионом</returns>
        public static string GetRegionModel(RegionInfo regionInfo)
        {
            // Builds a RegionModel from the region info and returns its GetJson output.
            return new RegionModel(regionInfo).GetJson();
        }

        #endregion

        #region GetCreditor

        /// <summary>
        ///     Возвращает строку с модели кредитора
        /// </summary>
        /// <param name="contactRow">Информация по кредитору</param>
        /// <returns>Строка с модели кредитора</returns>
        public static string GetCreditorModel(ContactDS.ContactRow contactRow)
        {
            // Wraps the contact row in a CreditorModel and serializes it through
            // Declension.Helpers.CreditorModelSerializer instead of the JsonConvert calls the
            // claim methods below use.
            return Declension.Helpers.CreditorModelSerializer.ToJsonString(new CreditorModel(contactRow));
        }

        #endregion

        #region GetCreditorClaims

        /// <summary>
        /// Возвращает список кредиторов для отправки сообщения включения требований
        /// </summary>
        /// <param name="claims">Список требований, которые указаны у кредитора</param>
        /// <returns>Строка с списком всех кредиторов и информацией по их требованиям</returns>
        public static string GetConvertedClaimsForEfrsbMessage(IEnumerable<CreditorClaimInfo> claims)
        {
            // InclusionClaimMessageController turns the claims into creditor registry items, and
            // JsonConvert serializes them with default settings.
            return JsonConvert.SerializeObject(InclusionClaimMessageController.BuildCreditorRegistryItems(claims));
        }

        /// <summary>
        /// Возвращает список кредиторов для отправки сообщения о получении требований
        /// </summary>
        /// <param name="claims">Список требований, которые указаны у кредитора</param>
        /// <returns>Строка с списком всех кредиторов и информацией по их требованиям</returns>
        public static string GetConvertedClaimsForEfrsbReceivingMessage(IEnumerable<CreditorClaimInfo> claims)
        {
            // Same serialization as above, but the items come from
            // ReceivingClaimMessageController.BuildMessageModels for the receiving-claim message.
            return JsonConvert.SerializeObject(ReceivingClaimMessageController.BuildMessageModels(claims));
        }

        /// <summary>
        /// Возвращает список кредиторов для отправки сообщения о получении требований
        /// </summary>
        /// <param name="creditorClaims">Список требований, которые указаны у кредитора</param>
        /// <returns>Строка с списком всех кредиторов и информацией по их требованиям</returns>
        public static string GetConvertedClaimsForEfrsbReceivingMessage(Dictionary<string, List<CreditorClaimInfo>> creditorClaims)
        {
            // Overload for claims already grouped in a dictionary keyed by string; the grouping is
            // passed to BuildGroupedMessageModels as is instead of being derived from a flat list.
            return JsonConvert.SerializeObject(ReceivingClaimMessageController.BuildGroupedMessageModels(creditorClaims));
        }

        #endregion

        #region GetTimeZone

        /// <summary>
        ///     Возвращает часовой пояс данного региона
        /// </summary>
        /// <param name="manProcRow">Данные по процедуре</param>
        /// <returns>Часовой пояс данного региона</returns>
        public static string GetRegionTimeZone(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // The lookup result may be null; that case is handled on the next line instead of
            // dereferencing it.
            var routeInfo = RegionAddressHelper.GetRegionInfo(manProcRow);
            // Missing region info falls back to RegionTimeZoneType.Empty, which has no case in
            // GetTimeZone and therefore yields an empty string.
            var timeZoneType = routeInfo == null ? RegionInfo.RegionTimeZoneType.Empty : routeInfo.TimeZone;
            return GetTimeZone(timeZoneType);
        }

        /// <summary>
        ///     Возвращает часовой пояс данного региона
        /// </summary>
        /// <param name="timeZone">Тип часового пояса для ЕФРСБ</param>
        /// <returns>Часовой пояс данного региона</returns>
        public static string GetTimeZone(EFRSBTimeZoneType timeZone)
        {
            // The text is the description attached to the EFRSB time-zone value, read by the
            // GetDescriptionString extension.
            return timeZone.GetDescriptionString();
        }

        /// <summary>
        ///     Возвращает часовой пояс данного региона
        /// </summary>
        /// <param name="timeZoneType">Тип часового пояса</param>
        /// <returns>Часовой пояс данного региона</returns>
        public static string GetTimeZone(RegionInfo.RegionTimeZoneType timeZoneType)
        {
            // Converts the region zone, counted from Moscow minus one up to Moscow plus nine, into
            // the matching EFRSB enum and then into its description. Example: TimeZoneTwo becomes
            // MoscowPlus2, and the result is that value's description string.
            switch (timeZoneType)
            {
                case RegionInfo.RegionTimeZoneType.TimeZoneMinusOne:
                    return GetTimeZone(EFRSBTimeZoneType.MoscowMinus1);
                case RegionInfo.RegionTimeZoneType.TimeZoneZero:
                    return GetTimeZone(EFRSBTimeZoneType.Moscow);
                case RegionInfo.RegionTimeZoneType.TimeZoneOne:
                    return GetTimeZone(EFRSBTimeZoneType.MoscowPlus1);
                case RegionInfo.RegionTimeZoneType.TimeZoneTwo:
                    return GetTimeZone(EFRSBTimeZoneType.MoscowPlus2);
                case RegionInfo.RegionTimeZoneType.TimeZoneThree:
                    return GetTimeZone(EFRSBTimeZoneType.MoscowPlus3);
                case RegionInfo.RegionTimeZoneType.TimeZoneFour:
                    return GetTimeZone(EFRSBTimeZoneType.MoscowPlus4);
                case RegionInfo.RegionTimeZoneType.TimeZoneFive:
                    return GetTimeZone(EFRSBTimeZoneType.MoscowPlus5);
                case RegionInfo.RegionTimeZoneType.TimeZoneSix:
                    return GetTimeZone(EFRSBTimeZoneType.MoscowPlus6);
                case RegionInfo.RegionTimeZoneType.TimeZoneSeven:
                    return GetTimeZone(EFRSBTimeZoneType.MoscowPlus7);
                case RegionInfo.RegionTimeZoneType.TimeZoneEight:
                    return GetTimeZone(EFRSBTimeZoneType.MoscowPlus8);
                case RegionInfo.RegionTimeZoneType.TimeZoneNine:
                    return GetTimeZone(EFRSBTimeZoneType.MoscowPlus9);
                // Empty and any other unlisted value give an empty string.
                default:
                    return string.Empty;
            }
        }

        #endregion

        #region Other Methods

        /// <summary>
        ///     Возвращает название файла для сохранения на доменный ресурс
        /// </summary>
        /// <param name="messageType">Тип сообщения</param>
        /// <param name="arbitralDecreeType">Тип судебного акта</param>
        /// <returns>Название файла для сохранения на доменный ресурс</returns>
        public static string GetFileNameToSave(MessageType messageType, ArbitralDecreeType arbitralDecreeType)
        {
            // Produces a title used as a file name. Many ArbitralDecree subtypes and several
            // message types get fixed titles, and everything else falls back to the GetMessageName
            // result of the message type.
            switch (messageType)
            {
                // For ArbitralDecree the title depends on the court act. Example: ArbitralDecree7
                // and ArbitralDecree18 both give the procedure-introduction title, while
                // ArbitralDecree3 has no case and falls to the generic name.
                case MessageType.ArbitralDecree:
                    switch (arbitralDecreeType)
                    {
                        case ArbitralDecreeType.ArbitralDecree1:
                        case ArbitralDecreeType.ArbitralDecree7:
                        case ArbitralDecreeType.ArbitralDecree11:
                        case ArbitralDecreeType.ArbitralDecree18:
                        case ArbitralDecreeType.ArbitralDecree19:
                            return "Сообщение о введении процедуры";
                        case ArbitralDecreeType.ArbitralDecree21:
                        case ArbitralDecreeType.ArbitralDecree25:
                        case ArbitralDecreeType.ArbitralDecree28:
                            return "Сообщение о завершении процедуры";
                        case ArbitralDecreeType.ArbitralDecree8:
                            return "Сообщение о прекращении производства по делу";
                        case ArbitralDecreeType.ArbitralDecree17:
                            return "Сообщение об удовлетворении заявления о намерении погасить";
                        case ArbitralDecreeType.ArbitralDecree24:
                            return "Сообщение о неприменении правил об освобождении";
                        case ArbitralDecreeType.ArbitralDecree22:
                            return "Сообщение о признании действий АУ незаконными";
                        case ArbitralDecreeType.ArbitralDecree23:
                            return "Сообщение о взыскании с арбитражного управляющего убытков";
                        case ArbitralDecreeType.ArbitralDecree29:
                            return "Сообщение о продлении процедуры";
                        default:
                            // Unlisted court acts, None and ArbitralDecreeEmpty included, use the
                            // generic name of the ArbitralDecree message type.
                            return messageType.GetMessageName();
                    }
                case MessageType.Meeting2:
                    return "Сообщение о собрании кредиторов";
                case MessageType.MeetingResult:
                    return "Сообщение о результате проведения СК";
                case MessageType.Committee2:
                    return "Уведомление о проведении комитета кредиторов";
                case MessageType.CommitteeResult:
                    return "Сообщение о результатах проведения комитета кредиторов";
                case MessageType.MeetingWorker2:
                    return "Сообщение о собрании работников, бывших работников должника";
                case MessageType.MeetingWorkerResult:
                    return "Сообщение о результатах проведения собрания работников";
                case MessageType.MeetingParticipantsBuilding2:
                    return "Уведомление о проведении собрания участников строительства";
                case MessageType.MeetingPartBuildResult:
                    return "Сообщение о результатах собрания участников строительства";
                case MessageType.PropertyInventoryResult:
                    return "Сведения о результатах инвентаризации имущества должника";
                case MessageType.AssessmentReport:
                    return "Отчет оценщика об оценке имущества должника";
                case MessageType.CreditorChoiceRightSubsidiary:
                    return "Сообщение о праве кредитора выбрать способ распоряжения правом требования о привлечении к субсидиарной ответственности";
                case MessageType.Auction2:
                    return "Сообщение о проведении торгов";
                case MessageType.DeliberateBankruptcy:
                    return "Сообщение о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства";
                // Every message type without a case here, None included, gets its name from
                // GetMessageName.
                default:
                    return messageType.GetMessageName();
            }
        }

        #endregion

        #region Aux Methods for Efrsb

        /// <summary>
        ///     Возвращает время работы арбитражного управляющего
        /// </summary>
        /// <param name="managerRow">Данные по арбитражному управляющему</param>
        /// <returns>Время работы арбитражного управляющего</returns>
        public static string GetManagerWorkTime(ManagerDS.ManagerRow managerRow)
        {
            // Both reception times must be set; if either column is null the result is empty.
            if (!managerRow.Isreception_time_beginNull() && !managerRow.Isreception_time_endNull())
            {
                // ToShortTimeString follows the current culture, and the text begins with a space.
                // Example: a 9:00 to 18:00 window gives " c 9:00 до 18:00" under a culture whose
                // short time pattern is H:mm.
                return $" c {managerRow.reception_time_begin.ToShortTimeString()} до {managerRow.reception_time_end.ToShortTimeString()}";
            }
            // Returned when at least one reception time is missing, so callers get text rather
            // than null.
            return string.Empty;
        }

        /// <summary>
        ///     Возвращает адрес арбитражного управляющего
        /// </summary>
        /// <param name="managerRow">Данные по арбитражном упрвавляющем</param>
        /// <returns>Адрес арбитражного управляющего</returns>
        public static string GetManagerAddress(ManagerDS.ManagerRow managerRow)
        {
            // A null address choice returns an empty string before the cast below can read the
            // column.
            if (managerRow.Isdefault_post_addressNull())
            {
                return string.Empty;
            }
            // The stored number is cast to StringUtils.DefaultPostAddress. Postal builds the
            // address from the a_ columns and Permanent from the h_ columns. Custom returns
            // c_address as stored, and a number matching no member gives an empty string.
            switch ((StringUtils.DefaultPostAddress) managerRow.default_post_address)
            {
                case StringUtils.DefaultPostAddress.Postal: //Почтовый
                    return StringUtils.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city, managerRow.a_address);
                case StringUtils.DefaultPostAddress.Permanent: //Постоянной регистрации
                    return StringUtils.Address(managerRow.h_index, managerRow.h_region, managerRow.h_city, managerRow.h_address);
                case StringUtils.DefaultPostAddress.Custom: //Другой
                    return managerRow.c_address;
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        ///     Возвращает в родительном падеже название суда
        ///     вынсившего определение
        /// </summary>
        /// <param name="manProcRow">Данные по процедуре</param>
        /// <returns>Название суда вынсившего определение</returns>
        public static string GetArbitrationCourt(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // A missing or empty contact id returns an empty string without querying contacts.
            if (manProcRow.Iscontact_idNull() || manProcRow.contact_id == Guid.Empty)
            {
                return string.Empty;
            }
            // Loads the contact record by id; an empty result set is handled below.
            var data = ContactBO.GetById(manProcRow.contact_id);
            if (!data.Contact.Any())
            {
                return string.Empty;
            }
            // The court name is taken from the lastname column of the first row only; any further
            // rows are ignored.
            var contactRow = data.Contact[0];
            if (contactRow.IslastnameNull() || string.IsNullOrEmpty(contactRow.lastname))
            {
                // A null or empty name returns an empty string, so the declension call below never
                // receives empty text.
                return string.Empty;
            }
            // DeclensionUtils puts the name into the genitive case.
            return DeclensionUtils.GetTextToPadezh(contactRow.lastname, Padezh.Genitive);
        }

        /// <summary>
        ///     Возвращает номер дела
        /// </summary>
        /// <param name="manProcRow">Данные по процедуре</param>
        /// <returns>Номер дела в виде строки</returns>
        public static string GetCaseNumberText(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // verdict_id is preferred; a null column is treated like an empty string.
            var verdictIdText = manProcRow.Isverdict_idNull() ? string.Empty : manProcRow.verdict_id;
            if (string.IsNullOrEmpty(verdictIdText))
            {
                // verdict_def_id is used only when verdict_id is null or empty.
                verdictIdText = manProcRow.Isverdict_def_idNull() ? string.Empty : manProcRow.verdict_def_id;
            }
            if (string.IsNullOrEmpty(verdictIdText))
            {
                // With neither number present the result is the bare sign "№".
                return "№";
            }
            // The sign and a space are prefixed only when "№" appears nowhere in the text.
            // Example: "12/34" becomes "№ 12/34", while "№12/34" is kept as is.
            return $"{(verdictIdText.IndexOf("№") == -1 ? "№ " : string.Empty)}{verdictIdText}";
        }
        #endregion
    }
}
