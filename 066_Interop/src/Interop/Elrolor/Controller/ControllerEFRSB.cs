/*
 * Translates between three ways of naming a published message: the MessageType enum, Russian
 * message titles, and single-character form codes. It also builds the JSON and display strings
 * used to fill in a message: region, creditor, claim lists, time zone, manager hours and address,
 * court name and case number. Every method is static and keeps no state, and only
 * GetArbitrationCourt reads data itself, through ContactBO. The methods chain as follows: a title
 * or form code becomes a MessageType, an ArbitralDecree message is refined to an
 * ArbitralDecreeType by its decision code, and GetFileNameToSave turns that pair back into a title
 * that ClearFileNameFromSpecialCharacters can make usable as a file name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using OBVEVO.Domain.Declension;
using OBVEVO.Common;
using OBVEVO.Data;
using OBVEVO.Data.BO;
using Interop.Elrolor.Model;
using Interop.Elrolor.Controller.CreditorClaim;
using Interop.Elrolor.Model.CreditorClaim;
using Declension.Helpers;
using DomainExtensions;
using Newtonsoft.Json;

namespace Interop.Elrolor.Controller
{
    /// <summary>
    /// Static helpers only; instances carry no data, so any member can be called directly on the
    /// type.
    /// </summary>
    public class ControllerEFRSB
    {
        /// <summary>
        /// Returns the JSON of a MessageModel built for the given type, except for
        /// MessageType.None, which yields an empty string. Callers therefore get the same
        /// empty-string result for None as the title overload gives for an unknown title.
        /// </summary>
        public static string GetMessageType(MessageType messageType)
        {
            return messageType == MessageType.None ? string.Empty : new MessageModel(messageType).GetJson();
        }

        /// <summary>
        /// Maps a Russian message title to the message-type JSON by exact, case-sensitive
        /// comparison, so extra spaces or different capitalisation fall to the default branch. A
        /// null title also reaches default, because no case label matches null.
        /// </summary>
        public static string GetMessageType(string message)
        {
            switch (message)
            {
                // All nine titles in this group, covering introduction, extension, completion and
                // termination of a procedure and the manager-related court notices, collapse into
                // the single ArbitralDecree type. The specific kind of decree is then chosen
                // separately by GetJudicialActEFRSB.
                case "Сообщение о введении процедуры":
                case "Сообщение о продлении процедуры":
                case "Сообщение об утверждении АУ":
                case "Сообщение о судебном акте":
                case "Сообщение о завершении процедуры":
                case "Сообщение о неприменении правил об освобождении":
                case "Сообщение о прекращении производства по делу":
                case "Сообщения об отстранении арбитражного управляющего":
                case "Сообщения об освобождении арбитражного управляющего":
                    {
                        return GetMessageType(MessageType.ArbitralDecree);
                    }
                case "Сообщение о проведении торгов":
                    {
                        return GetMessageType(MessageType.Auction2);
                    }
                case "Сообщение о собрании кредиторов":
                    {
                        return GetMessageType(MessageType.Meeting2);
                    }
                case "Сообщение о результате проведения СК":
                    {
                        return GetMessageType(MessageType.MeetingResult);
                    }
                case "Уведомление о проведении комитета кредиторов":
                    {
                        return GetMessageType(MessageType.Committee2);
                    }
                case "Сообщение о результатах проведения комитета кредиторов":
                    {
                        return GetMessageType(MessageType.CommitteeResult);
                    }
                case "Уведомление о получении требования кредитора":
                    {
                        return GetMessageType(MessageType.ReceivingCreditorDemand2);
                    }
                case "Уведомление о проведении собрания работников, бывших работников должника":
                    {
                        return GetMessageType(MessageType.MeetingWorker2);
                    }
                case "Сведения о решениях, принятых собранием работников, бывших работников должника":
                    {
                        return GetMessageType(MessageType.MeetingWorkerResult);
                    }
                case "Отчет оценщика об оценке имущества должника":
                    {
                        return GetMessageType(MessageType.AssessmentReport);
                    }
                case "Сообщение о праве кредитора выбрать способ распоряжения правом требования о привлечении к субсидиарной ответственности":
                    {
                        return GetMessageType(MessageType.CreditorChoiceRightSubsidiary);
                    }
                case "Сообщение о праве кредитора изменить способ распоряжения правом требования о привлечении к субсидиарной ответственности":
                    {
                        return GetMessageType(MessageType.ChangeCreditorChoiceRightSubsidiary);
                    }
                case "Уведомление о проведении собрания участников строительства":
                    {
                        return GetMessageType(MessageType.MeetingParticipantsBuilding2);
                    }
                case "Сообщение о результатах проведения собрания участников строительства":
                    {
                        return GetMessageType(MessageType.MeetingPartBuildResult);
                    }
                case "Сведения о результатах инвентаризации имущества должника":
                    {
                        return GetMessageType(MessageType.PropertyInventoryResult);
                    }
                case "Сообщение о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства":
                    {
                        return GetMessageType(MessageType.DeliberateBankruptcy);
                    }
                // Unrecognised titles produce an empty string rather than an exception, the same
                // result as passing MessageType.None to the other overload.
                default:
                    return string.Empty;
            }
        }

        /// <summary>
        /// Maps a one-character form code to a MessageType and returns None for anything else,
        /// including null or longer strings. The codes mix Latin letters, Cyrillic letters, digits
        /// and punctuation. Because switch labels must be distinct, look-alike characters are
        /// different keys: Latin "a" gives ArbitralDecree, while Cyrillic "а" gives
        /// DeliberateBankruptcy. When adding a code, check which alphabet the key is typed in.
        /// </summary>
        public static MessageType GetMessageTypeFromForm(string message)
        {
            switch (message)
            {
                // Latin letter key; compare with the Cyrillic "а" case further down, which maps to
                // DeliberateBankruptcy.
                case "a":
                    {
                        return MessageType.ArbitralDecree;
                    }
                case "t":
                    {
                        return MessageType.ReceivingCreditorDemand2;
                    }
                case "f":
                    {
                        return MessageType.Other;
                    }
                case "l":
                    {
                        return MessageType.Annul;
                    }
                case ".":
                    {
                        return MessageType.ApplicationReviewCourtDecision;
                    }
                case ",":
                    {
                        return MessageType.ChangeCreditorChoiceRightSubsidiary;
                    }
                case "*":
                    {
                        return MessageType.CreditorsDemandRegistered;
                    }
                case "B":
                    {
                        return MessageType.Rebuttal;
                    }
                case "E":
                    {
                        return MessageType.DisqualificationArbitrationManager2;
                    }
                // Latin "c" gives Meeting2; the Cyrillic "с" key lower down gives
                // ViewExecRestructuringPlan.
                case "c":
                    {
                        return MessageType.Meeting2;
                    }
                case "d":
                    {
                        return MessageType.MeetingResult;
                    }
                case "q":
                    {
                        return MessageType.Committee2;
                    }
                case "r":
                    {
                        return MessageType.CommitteeResult;
                    }
                case "z":
                    {
                        return MessageType.CourtAcceptanceStatement;
                    }
                case "6":
                    {
                        return MessageType.MeetingParticipantsBuilding2;
                    }
                case "7":
                    {
                        return MessageType.MeetingPartBuildResult;
                    }
                case "8":
                    {
                        return MessageType.PartBuildMonetaryClaim;
                    }
                // Cyrillic key, distinct from any Latin letter of similar shape.
                case "т":
                    {
                        return MessageType.TransferOwnershipRealEstate;
                    }
                case "m":
                    {
                        return MessageType.PropertyInventoryResult;
                    }
                case "n":
                    {
                        return MessageType.AssessmentReport;
                    }
                case "0":
                    {
                        return MessageType.TransferInsurancePortfolio;
                    }
                case "1":
                    {
                        return MessageType.BankOpenAccountDebtor;
                    }
                case "b":
                    {
                        return MessageType.Auction2;
                    }
                case "e":
                    {
                        return MessageType.TradeResult;
                    }
                case "s":
                    {
                        return MessageType.SaleOrderPledgedProperty2;
                    }
                case "у":
                    {
                        return MessageType.CancelAuctionTradeResult;
                    }
                case "х":
                    {
                        return MessageType.ChangeAuction2;
                    }
                // Latin "p" gives SaleContractResult2; the Cyrillic "р" key gives
                // ViewDraftRestructuringPlan.
                case "p":
                    {
                        return MessageType.SaleContractResult2;
                    }
                case "3":
                    {
                        return MessageType.RightUnsoldAsset;
                    }
                case "2":
                    {
                        return MessageType.ProcedureGrantingIndemnity;
                    }
                case "Z":
                    {
                        return MessageType.CourseOfSalePersonProperty;
                    }
                case "о":
                    {
                        return MessageType.MeetingWorker2;
                    }
                case "п":
                    {
                        return MessageType.MeetingWorkerResult;
                    }
                case "з":
                    {
                        return MessageType.DealInvalid2;
                    }
                // Two different codes, Cyrillic "й" and Latin "I", both resolve to
                // DealInvalidResult2, so this mapping is not one-to-one in reverse.
                case "й":
                case "I":
                    {
                        return MessageType.DealInvalidResult2;
                    }
                case "ё":
                    {
                        return MessageType.ActPersonDamages;
                    }
                case "ж":
                    {
                        return MessageType.ActReviewPersonDamages;
                    }
                case "C":
                    {
                        return MessageType.CreditorChoiceRightSubsidiary;
                    }
                case "D":
                    {
                        return MessageType.AccessionDeclarationSubsidiary;
                    }
                case "=":
                    {
                        return MessageType.PersonResponsibilityDeclaration;
                    }
                case "/":
                    {
                        return MessageType.PersonResponsibilityResult;
                    }
                case "g":
                    {
                        return MessageType.AppointAdministration;
                    }
                case "б":
                    {
                        return MessageType.IntentionCreditOrg;
                    }
                case "в":
                    {
                        return MessageType.LiabilitiesCreditOrg;
                    }
                case "г":
                    {
                        return MessageType.PerformanceCreditOrg;
                    }
                case "щ":
                    {
                        return MessageType.EstimatesCurrentExpenses;
                    }
                case "ъ":
                    {
                        return MessageType.OrderAndTimingCalculations;
                    }
                case "G":
                    {
                        return MessageType.ChangeEstimatesCurrentExpenses;
                    }
                case "ы":
                    {
                        return MessageType.InformationAboutBankruptcy;
                    }
                case "ь":
                    {
                        return MessageType.EstimatesAndUnsoldAssets;
                    }
                case "э":
                    {
                        return MessageType.RemainingAssetsAndRight;
                    }
                case "9":
                    {
                        return MessageType.StartSettlement;
                    }
                case "A":
                    {
                        return MessageType.ProcessInventoryDebtor;
                    }
                case "р":
                    {
                        return MessageType.ViewDraftRestructuringPlan;
                    }
                case "с":
                    {
                        return MessageType.ViewExecRestructuringPlan;
                    }
                // Cyrillic "а", not the Latin "a" handled at the top of the switch.
                case "а":
                    {
                        return MessageType.DeliberateBankruptcy;
                    }
                case "ф":
                    {
                        return MessageType.CancelDeliberateBankruptcy;
                    }
                case "ц":
                    {
                        return MessageType.ChangeDeliberateBankruptcy;
                    }
                // Any code not listed, including an empty string, yields None rather than
                // throwing.
                default:
                    return MessageType.None;
            }
        }

        /// <summary>
        /// Decision codes only matter for ArbitralDecree messages. For every other message type
        /// this returns None without reading decisionType, so a stale decision code on a non-decree
        /// message is ignored.
        /// </summary>
        public static ArbitralDecreeType GetJudicialActEFRSB(MessageType messageType, string decisionType, bool isPhysical)
        {
            return messageType == MessageType.ArbitralDecree ? GetJudicialActEFRSB(decisionType, isPhysical) : ArbitralDecreeType.None;
        }

        /// <summary>
        /// Resolves a numeric decision code in three stages. Null or empty input gives None. Codes
        /// shared by both debtor kinds are checked first, then a set chosen by isPhysical. Anything
        /// left over gives ArbitralDecreeEmpty, which is deliberately distinct from None: a code
        /// was present but not valid for this debtor kind.
        /// </summary>
        public static ArbitralDecreeType GetJudicialActEFRSB(string arbitralDecree, bool isPhysical)
        {
            if (string.IsNullOrEmpty(arbitralDecree))
                return ArbitralDecreeType.None;

            switch (arbitralDecree)
            {
                // These twelve codes are accepted whatever the value of isPhysical.
                case "29": return ArbitralDecreeType.ArbitralDecree29;
                case "30": return ArbitralDecreeType.ArbitralDecree30;
                case "31": return ArbitralDecreeType.ArbitralDecree31;
                case "28": return ArbitralDecreeType.ArbitralDecree28;
                case "3": return ArbitralDecreeType.ArbitralDecree3;
                case "4": return ArbitralDecreeType.ArbitralDecree4;
                case "8": return ArbitralDecreeType.ArbitralDecree8;
                case "6": return ArbitralDecreeType.ArbitralDecree6;
                case "22": return ArbitralDecreeType.ArbitralDecree22;
                case "23": return ArbitralDecreeType.ArbitralDecree23;
                case "17": return ArbitralDecreeType.ArbitralDecree17;
                case "12": return ArbitralDecreeType.ArbitralDecree12;
            }

            // Example: "18" with isPhysical true returns ArbitralDecree18, but with isPhysical
            // false it skips this block, misses the else block, and ends as ArbitralDecreeEmpty.
            // Likewise "1" is only recognised when isPhysical is false.
            if (isPhysical)
            {
                switch (arbitralDecree)
                {
                    case "18": return ArbitralDecreeType.ArbitralDecree18;
                    case "20": return ArbitralDecreeType.ArbitralDecree20;
                    case "21": return ArbitralDecreeType.ArbitralDecree21;
                    case "19": return ArbitralDecreeType.ArbitralDecree19;
                    case "24": return ArbitralDecreeType.ArbitralDecree24;
                    case "25": return ArbitralDecreeType.ArbitralDecree25;
                }
            }
            else
            {
                switch (arbitralDecree)
                {
                    case "11": return ArbitralDecreeType.ArbitralDecree11;
                    case "1": return ArbitralDecreeType.ArbitralDecree1;
                    case "9": return ArbitralDecreeType.ArbitralDecree9;
                    case "7": return ArbitralDecreeType.ArbitralDecree7;
                    case "10": return ArbitralDecreeType.ArbitralDecree10;
                    case "26": return ArbitralDecreeType.ArbitralDecree26;
                    case "27": return ArbitralDecreeType.ArbitralDecree27;
                }
            }

            // Reached for a non-empty code that matched neither the shared list nor the list for
            // this debtor kind.
            return ArbitralDecreeType.ArbitralDecreeEmpty;
        }

        /// <summary>
        /// Looks up the region of the procedure through RegionAddressHelper and serialises it
        /// through the RegionInfo overload below.
        /// </summary>
        public static string GetRegionModel(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            return GetRegionModel(RegionAddressHelper.GetRegionInfo(manProcRow));
        }

        public static string GetRegionModel(RegionInfo regionInfo)
        {
            return new RegionModel(regionInfo).GetJson();
        }

        /// <summary>
        /// Wraps the contact row in an ICreditor and serialises it with CreditorModelSerializer
        /// rather than the generic Json.NET call used for the claim lists.
        /// </summary>
        public static string GetCreditorModel(ContactDS.ContactRow contactRow)
        {
            return CreditorModelSerializer.Serialize(new ICreditor(contactRow));
        }

        /// <summary>
        /// Builds creditor-claim objects through InclusionClaimMessageController and serialises
        /// them with Json.NET default settings. It differs from the next method only in which
        /// controller shapes the claims.
        /// </summary>
        public static string GetConvertedClaimsForEfrsbMessage(IEnumerable<CreditorClaimInfo> claims)
        {
            return JsonConvert.SerializeObject(InclusionClaimMessageController.BuildCreditorClaims(claims));
        }

        /// <summary>
        /// Same input type as the previous method, but uses
        /// ReceivingClaimMessageController.BuildCreditorRecords, so the JSON has that controller's
        /// record shape.
        /// </summary>
        public static string GetConvertedClaimsForEfrsbReceivingMessage(IEnumerable<CreditorClaimInfo> claims)
        {
            return JsonConvert.SerializeObject(ReceivingClaimMessageController.BuildCreditorRecords(claims));
        }

        /// <summary>
        /// The null-conditional plus fallback means a procedure without region info is treated as
        /// RegionTimeZoneType.None, which the switch below turns into an empty string instead of
        /// throwing.
        /// </summary>
        public static string GetRegionTimeZone(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            return GetTimeZone(RegionAddressHelper.GetRegionInfo(manProcRow)?.TimeZone ?? RegionInfo.RegionTimeZoneType.None);
        }

        /// <summary>
        /// Returns the description text attached to the enum value through the GetDescriptionString
        /// extension, so the output string lives on EFRSBTimeZoneType, not here.
        /// </summary>
        public static string GetTimeZone(EFRSBTimeZoneType timeZone)
        {
            return timeZone.GetDescriptionString();
        }

        /// <summary>
        /// Translates the region time-zone enum one-to-one into the message time-zone enum for the
        /// eleven offsets from MoscowMinus1 to MoscowPlus9, then returns its description.
        /// </summary>
        public static string GetTimeZone(RegionInfo.RegionTimeZoneType timeZoneType)
        {
            switch (timeZoneType)
            {
                case RegionInfo.RegionTimeZoneType.MoscowMinus1:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.MoscowMinus1);
                    }
                case RegionInfo.RegionTimeZoneType.Moscow:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.Moscow);
                    }
                case RegionInfo.RegionTimeZoneType.MoscowPlus1:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.MoscowPlus1);
                    }
                case RegionInfo.RegionTimeZoneType.MoscowPlus2:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.MoscowPlus2);
                    }
                case RegionInfo.RegionTimeZoneType.MoscowPlus3:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.MoscowPlus3);
                    }
                case RegionInfo.RegionTimeZoneType.MoscowPlus4:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.MoscowPlus4);
                    }
                case RegionInfo.RegionTimeZoneType.MoscowPlus5:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.MoscowPlus5);
                    }
                case RegionInfo.RegionTimeZoneType.MoscowPlus6:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.MoscowPlus6);
                    }
                case RegionInfo.RegionTimeZoneType.MoscowPlus7:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.MoscowPlus7);
                    }
                case RegionInfo.RegionTimeZoneType.MoscowPlus8:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.MoscowPlus8);
                    }
                case RegionInfo.RegionTimeZoneType.MoscowPlus9:
                    {
                        return GetTimeZone(EFRSBTimeZoneType.MoscowPlus9);
                    }
            }

            // None and any value outside those eleven cases produce an empty string.
            return string.Empty;
        }

        /// <summary>
        /// Produces the Russian title used when saving a message. For ArbitralDecree messages the
        /// decree kind picks the title. Otherwise only messageType matters, so
        /// GetFileNameToSave(Auction2, anything) always returns the auction title. Unlisted
        /// combinations fall back to GetMessageName.
        /// </summary>
        public static string GetFileNameToSave(MessageType messageType, ArbitralDecreeType arbitralDecreeType)
        {
            if (messageType == MessageType.ArbitralDecree)
            {
                switch (arbitralDecreeType)
                {
                    // Example: ArbitralDecree with ArbitralDecree19, a code accepted only for
                    // physical debtors, lands here and returns the procedure-introduction title,
                    // the same title as codes 1, 7 and 11 accepted for other debtors.
                    case ArbitralDecreeType.ArbitralDecree1:
                    case ArbitralDecreeType.ArbitralDecree7:
                    case ArbitralDecreeType.ArbitralDecree11:
                    case ArbitralDecreeType.ArbitralDecree18:
                    case ArbitralDecreeType.ArbitralDecree19:
                        {
                            return "Сообщение о введении процедуры";
                        }
                    case ArbitralDecreeType.ArbitralDecree21:
                    case ArbitralDecreeType.ArbitralDecree25:
                    case ArbitralDecreeType.ArbitralDecree28:
                        {
                            return "Сообщение о завершении процедуры";
                        }
                    case ArbitralDecreeType.ArbitralDecree8:
                        {
                            return "Сообщение о прекращении производства по делу";
                        }
                    case ArbitralDecreeType.ArbitralDecree17:
                        {
                            return "Сообщение об удовлетворении заявления о намерении погасить";
                        }
                    case ArbitralDecreeType.ArbitralDecree24:
                        {
                            return "Сообщение о неприменении правил об освобождении";
                        }
                    case ArbitralDecreeType.ArbitralDecree22:
                        {
                            return "Сообщение о признании действий АУ незаконными";
                        }
                    case ArbitralDecreeType.ArbitralDecree23:
                        {
                            return "Сообщение о взыскании с арбитражного управляющего убытков";
                        }
                    case ArbitralDecreeType.ArbitralDecree29:
                        {
                            return "Сообщение о продлении процедуры";
                        }
                    // Decree kinds with no specific title, including None and ArbitralDecreeEmpty,
                    // use the generic name of the ArbitralDecree type.
                    default:
                        return messageType.GetMessageName();
                }
            }

            // Not every title returned below is one that the string overload of GetMessageType
            // accepts. For example, the MeetingWorker2 title here differs from the one that
            // overload matches, so passing these titles back in can yield an empty string.
            switch (messageType)
            {
                case MessageType.Meeting2:
                    {
                        return "Сообщение о собрании кредиторов";
                    }
                case MessageType.MeetingResult:
                    {
                        return "Сообщение о результате проведения СК";
                    }
                case MessageType.Committee2:
                    {
                        return "Уведомление о проведении комитета кредиторов";
                    }
                case MessageType.CommitteeResult:
                    {
                        return "Сообщение о результатах проведения комитета кредиторов";
                    }
                case MessageType.MeetingWorker2:
                    {
                        return "Сообщение о собрании работников, бывших работников должника";
                    }
                case MessageType.MeetingWorkerResult:
                    {
                        return "Сообщение о результатах проведения собрания работников";
                    }
                case MessageType.MeetingParticipantsBuilding2:
                    {
                        return "Уведомление о проведении собрания участников строительства";
                    }
                case MessageType.MeetingPartBuildResult:
                    {
                        return "Сообщение о результатах собрания участников строительства";
                    }
                case MessageType.PropertyInventoryResult:
                    {
                        return "Сведения о результатах инвентаризации имущества должника";
                    }
                case MessageType.AssessmentReport:
                    {
                        return "Отчет оценщика об оценке имущества должника";
                    }
                case MessageType.CreditorChoiceRightSubsidiary:
                    {
                        // The two literals join into exactly the title that the string overload of
                        // GetMessageType matches for CreditorChoiceRightSubsidiary.
                        return "Сообщение о праве кредитора выбрать способ распоряжения правом требования" +
                               " о привлечении к субсидиарной ответственности";
                    }
                case MessageType.Auction2:
                    {
                        return "Сообщение о проведении торгов";
                    }
                case MessageType.DeliberateBankruptcy:
                    {
                        return
                            "Сообщение о наличии или об отсутствии признаков преднамеренного или фиктивного банкротства";
                    }
            }

            // Message types without a hard-coded title use GetMessageName, which covers every type
            // reached from GetMessageTypeFromForm but missing from the switch above.
            return messageType.GetMessageName();
        }

        /// <summary>
        /// Builds a reception-hours fragment only when both begin and end times are set; if either
        /// is missing the result is empty. The fragment starts with a space so it can be appended
        /// straight after other text. ToShortTimeString formats with the current culture.
        /// </summary>
        public static string GetManagerWorkTime(ManagerDS.ManagerRow managerRow)
        {
            return !managerRow.Isreception_time_beginNull() && !managerRow.Isreception_time_endNull() ? $" c {managerRow.reception_time_begin.ToShortTimeString()} до {managerRow.reception_time_end.ToShortTimeString()}" : string.Empty;
        }

        public static string GetManagerAddress(ManagerDS.ManagerRow managerRow)
        {
            // A missing address selector means no address at all, even when the individual address
            // columns hold values.
            if (managerRow.Isdefault_post_addressNull())
                return string.Empty;

            // The selector chooses among three stored address sets. Values 0 and 1 are formatted
            // from their index, region, city and street parts in short form. Value 2 returns
            // c_address as stored, without formatting. Any other number gives an empty string.
            switch (managerRow.default_post_address)
            {
                case 0:
                    return
                        StringUtils.Address(managerRow.a_index, managerRow.a_region, managerRow.a_city,
                            managerRow.a_address, StringUtils.AddressForm.Short);

                case 1:
                    return
                        StringUtils.Address(managerRow.h_index, managerRow.h_region, managerRow.h_city,
                            managerRow.h_address, StringUtils.AddressForm.Short);

                case 2:
                    return managerRow.c_address;
            }

            return string.Empty;
        }

        public static string GetArbitrationCourt(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // A null id and Guid.Empty are both treated as "no court linked", which avoids a
            // lookup that could only miss.
            if (manProcRow.Iscontact_idNull() || manProcRow.contact_id == default(Guid))
                return string.Empty;

            // Loads the contact from storage on every call. This is the only method here that
            // reads data, so callers that build many messages repeat this lookup each time.
            var contactDs = ContactBO.GetById(manProcRow.contact_id);
            if (!contactDs.Contact.Any())
                return string.Empty;

            var contactRow = contactDs.Contact[0];
            // The court name is taken from the contact's lastname column. A null or empty value
            // yields an empty string rather than passing nothing to the declension helper.
            if (contactRow.IslastnameNull() || string.IsNullOrEmpty(contactRow.lastname))
                return string.Empty;

            // Returns the name declined into the Padezh.Datelnyj form by
            // StringUtils.GetTextToPadezh, so the output is a grammatical form of the stored name,
            // not the stored text itself.
            return StringUtils.GetTextToPadezh(contactRow.lastname, Padezh.Datelnyj);
        }

        public static string GetCaseNumberText(ManagerProcedureDS.ManagerProcedureRow manProcRow)
        {
            // Prefers verdict_id and falls back to verdict_def_id only when the first is null or
            // empty.
            var caseNumber = manProcRow.Isverdict_idNull() ? string.Empty : manProcRow.verdict_id;
            if (string.IsNullOrEmpty(caseNumber))
                caseNumber = manProcRow.Isverdict_def_idNull() ? string.Empty : manProcRow.verdict_def_id;

            // If neither column has a value, the result is just the number sign. Otherwise "№ " is
            // prefixed only when the number does not already contain "№", so "12-34" becomes "№
            // 12-34" while "№ 12-34" stays unchanged.
            return string.IsNullOrEmpty(caseNumber) ? "№" : $"{(caseNumber.IndexOf("№") == -1 ? "№ " : string.Empty)}{caseNumber}";
        }
    }

    /// <summary>
    /// String extension kept beside the controller so titles from GetFileNameToSave can be turned
    /// into file names.
    /// </summary>
    public static class ControllerEFRSBExtension
    {
        public static string ClearFileNameFromSpecialCharacters(this string fileName)
        {
            // Only the forward slash is replaced, by a space. Other characters that some file
            // systems reject pass through unchanged, and null or empty input is returned as given.
            return string.IsNullOrEmpty(fileName) ? fileName : fileName.Replace("/", " ");
        }
    }
}
