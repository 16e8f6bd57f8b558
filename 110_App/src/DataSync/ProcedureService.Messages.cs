/*
 * Builds the Russian-language notification and broadcast texts for a trade procedure. Each method
 * loads its own rows from static repositories: the trade row, the debtor record (CompanyInfo), the
 * organizer row and a contact row. It then picks localized fragments from StringTable according to
 * the trade's ownership type and concatenates them. BuildProcedureText is the core builder;
 * BuildElrolorProcedureMessage calls it with forBroadcast set and appends a type-specific tail,
 * and DescribeElrolorStatus supplies the opening text for type F. No state is shared between
 * calls. Every unguarded `.A[0]` lookup assumes the repository returned at least one row.
 */
using AmaCore;
using App.Data4;
using App.Resources;
using AppointmentSync;
using Contacts;
using CreditorRegistry;
using DataAccess;
using PersonalPropertyReports;
using Reporting;
using OBVEVO.Domain.Declension;
using Slepov.Russian.Morpher;
using System;
using System.Linq;
using System.Text;

namespace DataSync
{
    /// <summary>
    /// Модуль для создания сообщений рассылки
    /// </summary>
    public partial class ProcedureService
    {
        /// <summary>
        /// Получение сообщения о лоте (для извещений, протоколов и т.д.)
        /// </summary>
        [Obsolete("This method is deprecated, use OBVEVO.Data.ManagerProcedure.Controllers.MagerProcedureController.GetLongFoundation(...) instead.")]
        public static string BuildProcedureText(Guid tradeId, Guid debtorId, Guid organizerId, bool forBroadcast = false, bool includePlatformLink = true)
        {
            // Receives only two pieces at the very end, lot_main_info followed by email_text.
            // Every other fragment is first built as a separate string.
            System.Text.StringBuilder sb = new System.Text.StringBuilder();

            // Takes the first debtor row for debtorId. An empty result would make the index access
            // throw, so the id must exist.
            CompanyInfo lotDto = DebtorRepository.LoadDebtorDefault((debtorId)).A[0];


            // Organizer row for organizerId, with the same first-row assumption. Its columns later
            // feed org_info, etp_info, footer_info and action.
            ManagerDataSet.ManagerRow lotOrganizerData = DebtorRepository2.B((organizerId)).A[0];

            // The trade row must be loaded before the contact row, because the contact lookup is
            // keyed by trade.IdentifierValue2.
            ManagerProcedureDataSet.ManagerProcedureRow trade = LoadByIdentifier((tradeId)).A[0];

            // This contact row is used here only to read the column named by LocalText704 (falling
            // back to anr) for the court-name text.
            BankContactCollection.ContactRow ot = AddressRepository.LoadByKey((trade.IdentifierValue2), null, null).A[0];

            // sFinText opens lot_main_info. It is built from trade.ShortValue1 cast to
            // VoteResult2, the contact value, trade.am and true. The second FormatCourtName call
            // further down uses ShortValue2, aN and false instead, so the two calls are not
            // interchangeable.
            string sFinText = FoundationInfoFactory.FormatCourtName(((RecordHelper.VoteResult2)(trade.ShortValue1)), GetRowValueText(ot, StringTable.LocalText704(), StringTable.anr()), trade.am, true);

            // Формируем сообщение
            string email_text1 = string.Empty;
            // email_text1 to email_text3 and lot_info start empty. Any ownership type that has no
            // case in the switch leaves them empty.
            string email_text2 = string.Empty;
            string email_text3 = string.Empty;
            // email_text4End defaults to StringTable.d(). Only the A/C, B/D and E branches replace
            // it, and it closes lot_main_info.
            string email_text4End = StringTable.d();
            string lot_info = string.Empty;

            // Наименование лота в зависимости от типа продажи.
            RecordHelper.OwnershipType2 trade_type = RecordHelper.FindAssetType((trade.a), null);
            // trade_type is derived from the trade's type Guid (trade.a). The branch taken decides
            // the opening text (email_text1), the closing text (email_text2), the platform-link
            // text (email_text3), the ending fragment and lot_info.
            switch (trade_type)
            {
                // The Secondary/Primary branch and the b/d branch below differ only in lot_info:
                // anU here, anu there.
                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.Primary:
                    email_text1 = StringTable.anS();
                    // For these four types, ShortValue2 == -1 selects anT. The A/C through F
                    // branches test != -1 with the alternatives swapped, so read each condition
                    // carefully before editing.
                    if (trade.ShortValue2 == -1)
                        email_text2 = StringTable.anT();
                    else
                        email_text2 = StringTable.ans();

                    // email_text3 is read only while building etp_link, so it has an effect only
                    // when includePlatformLink is true.
                    email_text3 = StringTable.ant();

                    // lot_info is used only in the non-public branch further down, which is where
                    // Secondary, Primary, b and d always end up.
                    lot_info = StringTable.anU();
                    break;

                case RecordHelper.OwnershipType2.b:
                case RecordHelper.OwnershipType2.d:
                    email_text1 = StringTable.anS();
                    if (trade.ShortValue2 == -1)
                        email_text2 = StringTable.anT();
                    else
                        email_text2 = StringTable.ans();

                    email_text3 = StringTable.ant();

                    lot_info = StringTable.anu();
                    break;

                // A/C and B/D use different opening and link texts, but both set the ending to anX
                // and leave lot_info empty.
                case RecordHelper.OwnershipType2.A:
                case RecordHelper.OwnershipType2.C:
                    email_text1 = StringTable.anV();
                    if (trade.ShortValue2 != -1)
                        email_text2 = StringTable.anv();
                    else
                        email_text2 = StringTable.anW();

                    email_text3 = StringTable.anw();
                    // anX replaces the default ending that will terminate lot_main_info.
                    email_text4End = StringTable.anX();

                    break;

                case RecordHelper.OwnershipType2.B:
                case RecordHelper.OwnershipType2.D:
                    // The B/D branch follows the same structure as A/C, with its own fragments.
                    email_text1 = StringTable.anx();
                    if (trade.ShortValue2 != -1)
                        email_text2 = StringTable.anY();
                    else
                        email_text2 = StringTable.any();

                    email_text3 = StringTable.anZ();
                    email_text4End = StringTable.anX();

                    break;

                // Type E shares email_text2 and email_text3 with e and F, but e and F keep the
                // default ending.
                case RecordHelper.OwnershipType2.E:
                    email_text1 = StringTable.anz();
                    if (trade.ShortValue2 != -1)
                        email_text2 = StringTable.aOA();
                    else
                        email_text2 = StringTable.aOa();

                    email_text3 = StringTable.aOB();
                    email_text4End = StringTable.anX();

                    // When forBroadcast is set, this type replaces both the opening text and the closing
                    // fragment. The other types ignore forBroadcast inside the switch.
                    if (forBroadcast)
                    {
                        email_text1 = StringTable.aOb();
                        email_text4End = StringTable.aOC();
                    }

                    break;

                case RecordHelper.OwnershipType2.e:
                    // The opening text depends only on lotDto.Y here. DescribeElrolorStatus repeats
                    // the same choice for type F and then extends it.
                    if (lotDto.Y == false)
                        email_text1 = StringTable.aOc();
                    else
                        email_text1 = StringTable.aOD();

                    if (trade.ShortValue2 != -1)
                        email_text2 = StringTable.aOA();
                    else
                        email_text2 = StringTable.aOa();


                    email_text3 = StringTable.aOB();
                    break;

                // For F the opening comes from DescribeElrolorStatus. That method may load the
                // contact row a second time, and it returns early when MatchesKindByAltMain holds.
                case RecordHelper.OwnershipType2.F:
                    email_text1 = DescribeElrolorStatus(trade, lotDto);
                    if (trade.ShortValue2 != -1)
                        email_text2 = StringTable.aOA();
                    else
                        email_text2 = StringTable.aOa();

                    email_text3 = StringTable.aOB();
                    break;
            }


            // This runs after the switch, so LocalText538 is appended for every type, including
            // types whose email_text2 is still empty.
            if (!lotOrganizerData.Column05)
                email_text2 += StringTable.LocalText538();

            // Организатор
            // ФИО
            string org_fio = string.Empty;
            // The organizer's Column16 is declined into the genitive only when it is present and
            // non-empty. Otherwise org_fio stays empty, and org_info still gets all of its
            // surrounding fragments.
            if (!lotOrganizerData.IsColumn16Null() && !string.IsNullOrEmpty(lotOrganizerData.Column16))
                org_fio = TextUtils.DeclinePhrase(lotOrganizerData.Column16, Padezh.Genitive);

            // Reads three organizer columns by name through GetRowValueText, with aOe or anr used
            // when a value is missing. The result is appended last in email_text.
            string org_info = StringTable.aOd() + org_fio + StringTable.aOE() + GetRowValueText(lotOrganizerData, StringTable.aMi(), StringTable.aOe()) + StringTable.aDZ() + GetRowValueText(lotOrganizerData, StringTable.aMI(), StringTable.anr()) + StringTable.aOF() + GetRowValueText(lotOrganizerData, StringTable.aMh(), StringTable.anr()) + StringTable.aOf();


            string seller_info = string.Empty;
            // The non-short-circuit & evaluates all four checks. If all four debtor parts are
            // empty, the text falls back to aOg-less form aOG plus lotDto.K; otherwise the four
            // parts are joined after aOg.
            if (string.IsNullOrEmpty(lotDto.h) & string.IsNullOrEmpty(lotDto.I) & string.IsNullOrEmpty(lotDto.i) & string.IsNullOrEmpty(lotDto.J))
                seller_info = StringTable.aOG() + lotDto.K;
            else
                seller_info = StringTable.aOg() + TextUtils.JoinParts(lotDto.h, lotDto.I, lotDto.i, lotDto.J, TextUtils.JoinMode.Standard);

            // Выводим организатора для публичных предложений
            if (trade_type == RecordHelper.OwnershipType2.F && lotDto.aj)
                seller_info = StringTable.aOH();


            // Получаем реквизиты ЭТП
            string etp_info = GetRowValueText(lotOrganizerData, StringTable.aMg(), string.Empty);
            // etp_info is resolved in three steps: first the organizer column named by aMg, then
            // organizer Columns 07, 06, 08 and 09 joined in that order, and finally anr.
            if (string.IsNullOrEmpty(etp_info))
                etp_info = TextUtils.JoinParts(lotOrganizerData.Column07, lotOrganizerData.Column06, lotOrganizerData.Column08, lotOrganizerData.Column09, TextUtils.JoinMode.Standard);

            if (string.IsNullOrEmpty(etp_info))
                etp_info = StringTable.anr();


            // Starts empty. Both branches of the public/non-public split below can clear it again.
            string etp_link = string.Empty;
            // includePlatformLink controls whether the platform link is included. BuildElrolorProcedureMessage passes
            // false for every type it lists, so only other types keep the link there.
            if (includePlatformLink) // Указывать ли ссылку ЭТП
                etp_link = etp_link + StringTable.aOh() + email_text3 + StringTable.aOI() + etp_info;

            // Joins the organizer columns named by LocalText705, LocalText706 and LocalText704, in
            // that order. Falls back to anr when the result is empty.
            string footer_info = TextUtils.FormatPersonName(
                GetRowValueText(lotOrganizerData, StringTable.LocalText705(), string.Empty),
                GetRowValueText(lotOrganizerData, StringTable.LocalText706(), string.Empty),
                GetRowValueText(lotOrganizerData, StringTable.LocalText704(), string.Empty));

            if (string.IsNullOrEmpty(footer_info))
                footer_info = StringTable.anr();

            // Appends the trade column named by vm after sFinText. DateValue13 is added only when
            // Column36 is not null, because that null check guards this date.
            string lot_main_info = sFinText + StringTable.Vi() + GetRowValueText(trade, StringTable.vm(), StringTable.anr()) + StringTable.anb();
            if (!trade.IsColumn36Null())
                lot_main_info = lot_main_info + StringTable.anC() + trade.DateValue13.ToShortDateString() + StringTable.anc();

            // Ends with the aOi trade column and email_text4End. The public branch may append more
            // after this.
            lot_main_info = lot_main_info + StringTable.anE() + GetRowValueText(trade, StringTable.aOi(), StringTable.anr()) + email_text4End;


            // These variables are assigned only inside the public branch. lot_seller_info is not
            // read anywhere else.
            string lot_seller_info, lot_campany_info;
            StringBuilder data;
            // Types E, e and F build a structured block in `data`. Every other type, including
            // unknown ones, takes the else branch and gets plain concatenated text.
            if (trade_type == RecordHelper.OwnershipType2.E || trade_type == RecordHelper.OwnershipType2.e || trade_type == RecordHelper.OwnershipType2.F)  //  Публичная оферта или сообщения в эфир
            {
                // The seller name is formatted from the debtor columns named by aiL, aiM and ail.
                lot_seller_info = TextUtils.FormatPersonName(GetRowValueText(lotDto, StringTable.aiL(), string.Empty), GetRowValueText(lotDto, StringTable.aiM(), string.Empty), GetRowValueText(lotDto, StringTable.ail(), string.Empty));

                lot_campany_info = string.Empty;


                // For e and F, the raw seller name is used, or anr when it is empty. IIf evaluates
                // both arguments, which is harmless here. For E, a non-empty name is instead
                // replaced by the genitive full name built from DeclineFioInfo.
                if (trade_type == RecordHelper.OwnershipType2.e || trade_type == RecordHelper.OwnershipType2.F)  //  Публичная оферта или сообщения в эфир
                {
                    lot_campany_info = Microsoft.VisualBasic.Interaction.IIf((string.IsNullOrEmpty(lot_seller_info)), StringTable.anr(), lot_seller_info).ToString();
                }

                else
                {
                    if (string.IsNullOrEmpty(lot_seller_info))
                        lot_campany_info = StringTable.anr();
                    else
                        lot_campany_info =
                   DeclensionExtensions.DeclineFullName(
                    FioDeclensionFormatter.DeclineFioInfo(lotDto, null, null),
                    Padezh.Genitive);
                }

                // в эфир
                if (forBroadcast)
                    etp_link = string.Empty;

                // Lines are appended in a fixed order: company text, the aMH and aiN values, the
                // ais value (F only), the short description, the LocalText702 value, the postal
                // value D, seller_info, the optional priznak, the aB separator and finally
                // email_text1.
                data = new StringBuilder();
                // Defaults to aOe. It is replaced by the FormatSplitName form of y only when bk()
                // is not true and y is non-empty.
                string shortDescriptionLot = StringTable.aOe();


                if (!(lotDto.bk() == true) && !string.IsNullOrEmpty(lotDto.y))
                {
                    shortDescriptionLot = FormatSplitName(lotDto.y);
                }

                data.Append(lot_campany_info);
                data.AppendFormat(StringTable.aOJ(), GetRowValueText(lotDto, StringTable.aMH(), StringTable.anr()));
                data.AppendFormat(StringTable.aOj(), GetRowValueText(lotDto, StringTable.aiN(), StringTable.anr()));
                // Only type F gets the extra line from the column named by ais.
                if (trade_type == RecordHelper.OwnershipType2.F)
                    data.AppendFormat(StringTable.aOK(), GetRowValueText(lotDto, StringTable.ais(), StringTable.anr()));
                data.AppendFormat(StringTable.aOk(), shortDescriptionLot);

                data.AppendFormat(StringTable.aOL(), GetRowValueText(lotDto, StringTable.LocalText702(), StringTable.anr()));


                // D is appended only when at() is not true and D is non-empty. Otherwise the line
                // is skipped entirely, not filled with a placeholder.
                if (!(lotDto.at() == true) && !string.IsNullOrEmpty(lotDto.D))
                    data.AppendFormat(StringTable.aOl(), lotDto.D);


                data.Append(seller_info);


                // The priznak line needs three things: bv() must not be true, aE must be
                // non-empty, and FormatWithCount must return a non-empty string.
                if (!(lotDto.bv() == true) && !string.IsNullOrEmpty(lotDto.aE))
                {
                    string priznak = DebtorNameFormatter.FormatWithCount(lotDto, true);
                    if (!string.IsNullOrEmpty(priznak))
                        data.AppendFormat(StringTable.RX(), priznak);
                }

                data.Append(StringTable.aB());
                // email_text1 closes the block, so for F the status text from
                // DescribeElrolorStatus lands at the very end of lot_main_info.
                data.AppendFormat(StringTable.aOM(), email_text1);
                lot_main_info = lot_main_info + data.ToString();
            }

            else
            {
                // Non-public layout: debtor name B, the LocalText703 and LocalText702 values, the
                // four-part join from GetPersonFullName, then lot_info, email_text1 and aCW.
                lot_main_info = lot_main_info + lotDto.B + StringTable.aOE()
                    + GetRowValueText(lotDto, StringTable.LocalText703(), StringTable.aOe()) + StringTable.aDZ()
                    + GetRowValueText(lotDto, StringTable.LocalText702(), StringTable.anr()) + StringTable.aOF() +
                    GetPersonFullName(lotDto) + StringTable.aki()
                    + lot_info + email_text1 + StringTable.aCW();

                // For non-public types the link is dropped only when forBroadcast is set and includePlatformLink is false.
                // With forBroadcast alone it stays.
                if (forBroadcast) if (!includePlatformLink) etp_link = string.Empty;
            }


            // Organizer Column31 is reformatted with FormatSplitName when present, otherwise aOe
            // is used. In email_text it sits just before etp_link.
            string action = StringTable.aOe();
            if (!lotOrganizerData.IsColumn31Null() && !string.IsNullOrEmpty(lotOrganizerData.Column31))
                action = FormatSplitName(lotOrganizerData.Column31);

            StringBuilder feedMessage = new StringBuilder();


            string prefix;
            // When MatchesKindByIndex holds, the feed is just email_text2. Otherwise it is built
            // from a court-name prefix, dates and trade.f, and then email_text2.
            if (FoundationInfoFactory.MatchesKindByIndex(trade, trade_type))
                feedMessage.Append(email_text2);
            else

            {
                // This call uses ShortValue2, aN and false, whereas the opening text used
                // ShortValue1, am and true.
                prefix = FoundationInfoFactory.FormatCourtName(((RecordHelper.VoteResult2)(trade.ShortValue2)), GetRowValueText(ot, StringTable.LocalText704(), StringTable.anr()), trade.aN, false);

                // aOm receives the prefix as argument 0 and the short form of DateValue3 as
                // argument 1.
                feedMessage.AppendFormat(
                    StringTable.aOm(),
                    prefix,

                    trade.DateValue3.ToShortDateString());
                // DateValue14 is added only when Column37 is not null, because that null check
                // guards this date.
                if (!trade.IsColumn37Null())
                    feedMessage.Append(
                        StringTable.aON() + trade.DateValue14.ToShortDateString() + StringTable.aOn());

                feedMessage.Append(
                    StringTable.aOO() + trade.f + email_text2);
            }


            // Assembly order: feed text, d(), footer, the organizer's LocalText702 value, aOP,
            // action, etp_link, aB and org_info.
            string email_text = feedMessage.ToString() + StringTable.d() +
                footer_info + StringTable.aOo() + GetRowValueText(lotOrganizerData, StringTable.LocalText702(), StringTable.anr()) + StringTable.aOP()
                + action + etp_link + StringTable.aB() + org_info;

            // lot_main_info always precedes the feed and organizer text in the result.
            sb.Append(lot_main_info);
            sb.Append(email_text);

            return sb.ToString();
        }



        /// <summary>
        /// Builds the opening text for type F. It starts with the same aOc/aOD choice on lotDto.Y
        /// that case e uses. When MatchesKindByAltMain holds, it appends aOp and returns without
        /// any further loading. Otherwise it appends dates and the court text. Example: Y false, no
        /// match, Co() false, Column53 null gives aOc + aCW + sFinText + Vi + short aK date + aOO +
        /// f + aOq.
        /// </summary>
        public static string DescribeElrolorStatus(ManagerProcedureDataSet.ManagerProcedureRow trade, CompanyInfo lotDto)
        {
            string lotExtraRecord;
            if (lotDto.Y == false)
            { lotExtraRecord = StringTable.aOc(); }
            else
            { lotExtraRecord = StringTable.aOD(); }

            if (FoundationInfoFactory.MatchesKindByAltMain(trade))
            {
                lotExtraRecord += StringTable.aOp();
                return lotExtraRecord;
            }

            // Defaults to aOQ. The short form of aK replaces it only when Co() returns false.
            string endDateDescription = StringTable.aOQ();
            if (!trade.Co())
                endDateDescription = trade.aK.ToShortDateString();

            // Loads the contact row again by IdentifierValue2. When called from
            // BuildProcedureText, this is the same row already loaded there. An empty result would
            // throw.
            BankContactCollection.ContactRow ot = AddressRepository.LoadByKey((trade.IdentifierValue2), null, null).A[0];
            // The court text here uses aJ and ap, not the ShortValue1/am pair used by
            // BuildProcedureText.
            string sFinText = FoundationInfoFactory.FormatCourtName(((RecordHelper.VoteResult2)(trade.aJ)), GetRowValueText(ot, StringTable.LocalText704(), StringTable.anr()), trade.ap, true);
            string dateBegin = string.Empty;
            // dateBegin stays empty unless Column53 is set, which guards the aj date.
            if (!trade.IsColumn53Null())
                dateBegin = StringTable.aON() + trade.aj.ToShortDateString() + StringTable.aB();

            lotExtraRecord = lotExtraRecord + StringTable.aCW() + sFinText + StringTable.Vi() + endDateDescription + dateBegin +
                                          StringTable.aOO() + trade.f + StringTable.aOq();
            return lotExtraRecord;
        }

        /// <summary>
        /// Joins the debtor values named by ach, acI, aci and acJ with JoinWithSeparators. Missing
        /// values become anr, except for the aci value, which has special handling.
        /// </summary>
        private static string GetPersonFullName(CompanyInfo lotDto)
        {
            var миf = GetRowValueText(lotDto, StringTable.ach(), StringTable.anr());

            var naselPunkt = GetRowValueText(lotDto, StringTable.acI(), StringTable.anr());

            var ulica = GetRowValueText(lotDto, StringTable.aci(), string.Empty);

            // When the aci value is empty, an EntryLookup match whose subtitle fits the pattern
            // leaves it empty. A null lookup result or a non-matching subtitle turns it into anr.
            if (string.IsNullOrEmpty(ulica))
            {
                var rayon = EntryLookup.FindByItem(lotDto, true);
                if (rayon is null || !EntryLookup.MatchesPattern(rayon.GetSubtitle()))
                    ulica = StringTable.anr();
            }

            var dom = GetRowValueText(lotDto, StringTable.acJ(), StringTable.anr());

            return TextUtils.JoinWithSeparators(миf, naselPunkt, ulica, dom);
        }
        /// <summary>
        /// Выделение ключевых данных
        /// </summary>
        public static string FormatSplitName(string aa)
        {
            // Splits on spaces and hyphens. Empty pieces are kept, so "a  b" (two spaces) yields
            // three pieces. A null argument would throw here.
            string[] array = aa.Split(new char[]
            {
        ' ',
        '-'
            });
            string result;
            // Only exactly four pieces are reformatted through the sQ format. For example, "a b-c
            // d" gives four pieces; any other count returns the input unchanged.
            if (array.Count<string>() == 4)
            {
                result = string.Format(StringTable.sQ(), new object[]
                {
            array[0],
            array[1],
            array[2],
            array[3]
                });
            }
            else
            {
                result = aa;
            }
            return result;
        }



        /// <summary>
        /// Получение текста для сообщений способа продажи
        /// </summary>
        public static string DescribeTradeDates(ManagerProcedureDataSet.ManagerProcedureRow aa, string ab)
        {
            // Returns either a single fixed phrase or a composed description of the procedure's
            // dates and kind. The caller supplies the text `ab` that is inserted for kinds 0 and
            // 1.
            string ac = string.Empty;
            bool ad = false;
            // ad is true when Column36 and Column53 are both null, or when both are set and
            // DateValue13 equals aj. Either case means the two dates agree.
            if (aa.IsColumn36Null() && aa.IsColumn53Null() || (!aa.IsColumn36Null() && !aa.IsColumn53Null() && aa.DateValue13 == aa.aj))
                ad = true;

            // Действует приоритет даты окончания подачи заявок
            if (aa.aJ == aa.ShortValue1 && aa.DateValue1 == aa.aK && aa.am == aa.ap && ad == true)
                ac = StringTable.aOR();

            else
            {
                // The prefix depends on aJ. For value 2, ap is declined into the genitive. For
                // values 1 and 0, ab follows aOS or aOs. Any other value adds no prefix, but the
                // date parts are still appended.
                switch (aa.aJ)
                {
                    case 2:
                        ac += StringTable.aOr() + TextUtils.DeclinePhrase(aa.ap, Padezh.Genitive);
                        break;

                    case 1:
                        ac += StringTable.aOS() + ab;
                        break;

                    case 0:
                        ac += StringTable.aOs() + ab;
                        break;
                }
                // The aK date is added with Vi/Ti around it only when Co() is false. The aj date
                // is added only when Column53 is set.
                if (!aa.Co())
                    ac = ac + StringTable.Vi() + aa.aK.ToShortDateString() + StringTable.Ti();
                if (!aa.IsColumn53Null())
                {
                    ac += StringTable.aON();
                    ac = ac + aa.aj.ToShortDateString() + StringTable.aOn();
                }

                // Every composed result ends with aOO, trade field f and aOT.
                ac = ac + StringTable.aOO() + aa.f;
                ac += StringTable.aOT();
            }

            return ac;
        }


        /// <summary>
        /// Обобщенное сообщение для вывода в ЭФИР
        /// </summary>
        public static string GetDefaultMessage()
        {
            // Returns the fixed aOt text. It needs no data and makes no repository calls.
            return StringTable.aOt();
        }

        /// <summary>
        /// Получение текста для сообщений
        /// </summary>
        [Obsolete("This method is deprecated, use OBVEVO.Data.ManagerProcedure.Controllers.MagerProcedureController.GetTradeMessageForElrolor(...) instead.")]
        public static string BuildTradeMessage(ManagerProcedureDataSet.ManagerProcedureRow aa, string ab, bool ac = false)
        {
            // Returns an empty string when IdentifierValue2 or B is Guid.Empty, because the
            // contact row or debtor record then stays null and the check below exits early.
            StringBuilder sb = new StringBuilder();

            BankContactCollection.ContactRow ot = null;
            if (aa.IdentifierValue2 != Guid.Empty)
                ot = AddressRepository.LoadByKey((aa.IdentifierValue2), null, null).A[0];

            // Продавец
            CompanyInfo lotDto = null;
            if (aa.B != Guid.Empty)
                lotDto = DebtorRepository.LoadDebtorDefault((aa.B)).A[0];

            if (lotDto == null || ot == null)
                return sb.ToString();

            string lot_campany_info = string.Empty;

            DeclensionFIOInfo seller_info_fio;
            // For types e and F, the company text is the genitive full name. Other types use the
            // raw name B. In both cases ap() true gives aOe.
            if (aa.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e) ||
                aa.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.F))
            {
                seller_info_fio = FioDeclensionFormatter.DeclineFioInfo(lotDto, null, null);
                if (!lotDto.ap())
                    lot_campany_info = DeclensionExtensions.DeclineFullName(seller_info_fio, Padezh.Genitive);
                else
                    lot_campany_info = StringTable.aOe();
            }
            else
            {
                if (!lotDto.ap())
                    lot_campany_info = lotDto.B;
                else
                    lot_campany_info = StringTable.aOe();
            }

            string lote_post_index = string.Empty;
            // Each of the following blocks pairs a debtor value with its own null-check method and
            // uses anr or aOe when the check reports missing.
            if (!lotDto.at())
                lote_post_index = lotDto.D; // Продавец.Индекс
            else
                lote_post_index = StringTable.anr();


            string lote_location = string.Empty;
            if (!lotDto.ar())
                lote_location = lotDto.C;
            else
                lote_location = StringTable.anr();


            string Lot_Muncipal_disctruct = string.Empty;
            if (!lotDto.br())
                Lot_Muncipal_disctruct = lotDto.aC;
            else
                Lot_Muncipal_disctruct = StringTable.aOe();


            string begin_recpt_application = string.Empty;
            if (!lotDto.bq())
            {
                begin_recpt_application = lotDto.ab.ToShortDateString();
            }
            else
            {
                begin_recpt_application = StringTable.aOe();
            }

            string finish_recpt_application = string.Empty;
            if (!lotDto.Cc())
            {
                finish_recpt_application = lotDto.ah.ToShortDateString();
            }
            else
            {
                finish_recpt_application = StringTable.aOe();
            }

            string short_description_lot = string.Empty;
            if (!lotDto.bk())
            {
                short_description_lot = lotDto.y;
            }
            else
            {
                short_description_lot = StringTable.aOe();
            }

            string organizer_email = string.Empty;
            // The four parts are joined unless all four checks Bc to Bf are true. For type F with
            // aj set, the result is then overridden by aOU.
            if (!(lotDto.Bc() & lotDto.Bd() & lotDto.Be() & lotDto.Bf()))
            {
                organizer_email = TextUtils.JoinParts(lotDto.h, lotDto.I, lotDto.i, lotDto.J, TextUtils.JoinMode.Standard);
            }
            else
            {
                organizer_email = StringTable.anr();
            }

            if (aa.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.F) & lotDto.aj == true)
                organizer_email = StringTable.aOU();

            string org_phone = string.Empty;
            // The contact's b value passes through ToGenitiveCase, which may return it unchanged.
            // ad() true gives anr.
            if (!ot.ad())
                org_phone = ToGenitiveCase(ot.b);
            else
                org_phone = StringTable.anr();

            string lot_number = string.Empty;
            if (!aa.IsColumn20Null())
                lot_number = aa.G;
            else
                lot_number = StringTable.aOe();

            // The else directly below binds to the inner `if (ac)`. The outer else covers a null
            // Column23 and yields aOu. ac chooses short versus long date format.
            string get_finishbids_date = string.Empty;
            if (!aa.IsColumn23Null())
                if (ac) get_finishbids_date = aa.DateValue1.ToShortDateString();
                else
                    get_finishbids_date = aa.DateValue1.ToLongDateString();
            else
                get_finishbids_date = StringTable.aOu();

            string lot_muncipal_distruct_lot = string.Empty;
            string nomenclatore_id = string.Empty;

            // Looks up a row by the trade's type Guid. With no rows, both the lowercased c value
            // and nomenclatore_id stay empty. For F, nomenclatore_id is the fixed aOV instead of
            // the row's C.
            RecordSet2 disTrade = RecordQueries.LoadByIdInTransaction(aa.a, null, null);
            if (disTrade.A.f > 0)
            {
                lot_muncipal_distruct_lot = disTrade.A[0].c.ToLower();
                if (aa.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.F))
                    nomenclatore_id = StringTable.aOV();
                else
                    nomenclatore_id = disTrade.A[0].C;
            }

            // lotDto and ot cannot be null here because of the earlier return, so this block
            // always runs.
            if ((lotDto != null) && (ot != null) && (aa != null))
            {
                // Получение сообщения для ЭФИР
                StringBuilder data = new StringBuilder();

                // The non-short-circuit | evaluates both Guid comparisons. The result matches a
                // logical OR of the e and F checks.
                if (aa.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e) |
                    aa.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.F)
                    )
                {
                    string priznak = String.Empty;
                    if (!(lotDto.bv() == true) && !String.IsNullOrEmpty(lotDto.aE))
                    {
                        // A non-empty priznak gets LocalText487 as a prefix before it is placed in
                        // the aOw line.
                        priznak = DebtorNameFormatter.FormatWithCount(lotDto, true);
                        if (!string.IsNullOrEmpty(priznak))
                            priznak = StringTable.LocalText487() + priznak;
                    }
                    // The F template aOv takes five arguments, including the finish date. The e
                    // template aOW omits that date and takes four.
                    if (aa.a == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.F))
                        data.AppendFormat(
                        StringTable.aOv(),
                        begin_recpt_application,
                        Lot_Muncipal_disctruct,
                        finish_recpt_application,
                        short_description_lot,
                        lote_location);
                    else
                        data.AppendFormat(
                        StringTable.aOW(),
                        begin_recpt_application,
                        Lot_Muncipal_disctruct,
                        short_description_lot,
                        lote_location);

                    if (!(lotDto.at() == true) && !string.IsNullOrEmpty(lotDto.D))
                        data.AppendFormat(StringTable.aOl(), lotDto.D);

                    data.AppendFormat(StringTable.aOw(),
                        organizer_email,
                        priznak);
                }

                else

                {
                    // Other types get a single aOX line with the post index, location and
                    // organizer_email.
                    data.AppendFormat(StringTable.aOX(), lote_post_index, lote_location, organizer_email);
                }
                // aOx uses placeholders 0 to 6. The `data` StringBuilder is passed as an object
                // and rendered through its ToString.
                sb.Append(string.Format(StringTable.aOx(),
                    lot_muncipal_distruct_lot,
                    lot_campany_info,
                    data,
                    org_phone,
                    get_finishbids_date,
                    lot_number,
                    nomenclatore_id));

                // The organizer row is loaded only inside this block, by aa.A. An empty result
                // would throw.
                ManagerDataSet.ManagerRow lotOrganizerData = DebtorRepository2.B((aa.A)).A[0];

                string special_organization_name = string.Empty;
                // The name is built only when at least one of Columns 02, 04 and 03 is set. Null
                // columns are replaced by empty strings.
                if (!(lotOrganizerData.IsColumn02Null() & lotOrganizerData.IsColumn04Null() & lotOrganizerData.IsColumn03Null()))
                {
                    special_organization_name =
                   TextUtils.FormatPersonName(lotOrganizerData.IsColumn02Null() ? string.Empty : lotOrganizerData.Column02, lotOrganizerData.IsColumn04Null() ? string.Empty : lotOrganizerData.Column04, lotOrganizerData.IsColumn03Null() ? string.Empty : lotOrganizerData.Column03);
                }

                string organizer_ulica = string.Empty;
                // Any non-null column among 07, 06, 08 and 09 selects Column25. When all four are
                // null, aGL is used.
                if (!(lotOrganizerData.IsColumn07Null() & lotOrganizerData.IsColumn06Null() & lotOrganizerData.IsColumn08Null() & lotOrganizerData.IsColumn09Null()))
                {
                    organizer_ulica = lotOrganizerData.Column25;
                }
                else
                {
                    organizer_ulica = StringTable.aGL();
                }

                string organizer_nas_punkt = string.Empty;
                if (!lotOrganizerData.IsColumn30Null())
                {
                    organizer_nas_punkt = lotOrganizerData.Column30;
                }
                else
                {
                    organizer_nas_punkt = StringTable.anr();
                }
                string organizer_country = string.Empty;
                if (!lotOrganizerData.IsColumn31Null())
                {
                    organizer_country = FormatSplitName(lotOrganizerData.Column31);
                }
                else
                {
                    organizer_country = StringTable.aGL();
                }


                string region = string.Empty;
                if (!lotOrganizerData.IsColumn10Null())
                {
                    region = lotOrganizerData.Column10;
                }
                else
                {
                    region = StringTable.anr();
                }
                string city = string.Empty;
                if (!lotOrganizerData.IsColumn36Null())
                {
                    // City prefers Column36, then Column16, each declined into the genitive
                    // through DebtorRepository2.A. Otherwise anr is used.
                    city = DebtorRepository2.A(lotOrganizerData.Column36, Padezh.Genitive);
                }
                else if (!lotOrganizerData.IsColumn16Null())
                {
                    city = DebtorRepository2.A(lotOrganizerData.Column16, Padezh.Genitive);
                }
                else
                {
                    city = StringTable.anr();
                }

                string zip_code = string.Empty;
                if (!lotOrganizerData.IsColumn20Null())
                {
                    zip_code = lotOrganizerData.Column20;
                }
                else
                {
                    zip_code = StringTable.anr();
                }

                string email = string.Empty;
                if (!lotOrganizerData.IsColumn19Null())
                {
                    email = lotOrganizerData.Column19;
                }
                else
                {
                    email = StringTable.anr();
                }

                string phone = string.Empty;
                if (!lotOrganizerData.IsColumn18Null())
                {
                    phone = lotOrganizerData.Column18;
                }
                else
                {
                    phone = StringTable.aGL();
                }

                string special_organization_site = string.Empty;
                if (!lotOrganizerData.IsColumn41Null())
                {
                    special_organization_site = lotOrganizerData.Column41;
                }
                else
                {
                    special_organization_site = StringTable.anr();
                }
                // aOY takes eleven arguments. lot_campany_info is reused as the last one.
                sb.Append(string.Format(StringTable.aOY(), special_organization_name,
                    organizer_nas_punkt,
                    organizer_country,
                    organizer_ulica,
                    special_organization_site,
                    region,
                    city,
                    zip_code,
                    email,
                    phone,
                    lot_campany_info));

                // Для подробной инфы файл описание
                sb.Append(ab);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Получение текста для сообщения процедур
        /// </summary>
        [Obsolete("This method is deprecated, use OBVEVO.Data.ManagerProcedure.Controllers.MagerProcedureController.GetProcedureMessageForElrolor(...) instead.")]
        public static string BuildElrolorProcedureMessage(ManagerProcedureDataSet.ManagerProcedureRow aa)
        {
            // Collects the BuildProcedureText output followed by a type-specific tail. Types not
            // handled in the final switch get no tail.
            StringBuilder sb = new StringBuilder();

            ManagerDataSet.ManagerRow lotOrganizerData = DebtorRepository2.B((aa.A)).A[0];

            // Продавец
            CompanyInfo lotDto = DebtorRepository.LoadDebtorDefault((aa.B)).A[0];

            // Only the first contact row is read below, unguarded, for procedureType.
            BankContactCollection ot = AddressRepository.LoadByKey((aa.IdentifierValue2), null, null);

            string tradeDate = StringTable.aOy();
            string hour = StringTable.aOZ();
            string minutes = StringTable.aOZ();
            // tradeDate defaults to aOy, and hour and minutes to aOZ. Time is filled in only when
            // the hour or the minute is above zero, so a midnight value keeps the defaults.
            // Example: 9:05 gives hour "9" and minutes LocalText511 + "5".
            if (!aa.IsColumn04Null())
            {
                tradeDate = aa.DateValue6.ToShortDateString();
                if (!(aa.DateValue6.Hour <= 0) || !(aa.DateValue6.Minute <= 0))
                {
                    hour = aa.DateValue6.Hour.ToString();
                    minutes = aa.DateValue6.Minute.ToString();
                    if (minutes.Length == 1)
                    {
                        minutes = StringTable.LocalText511() + minutes;
                    }
                }
            }

            // Joins an empty first part with the contact's f, G and g values.
            string procedureType = TextUtils.JoinParts(string.Empty, ot.A[0].f, ot.A[0].G, ot.A[0].g, TextUtils.JoinMode.Standard);


            // Compares aa.a against each listed type's Guid through case guards. Any type not
            // listed, such as B or D, keeps true, and the value is passed on as
            // includePlatformLink.
            bool isPublicOfferButtonNeeded = true;
            switch (aa.a)
            {
                case Guid guid_1 when guid_1.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary)):
                case Guid guid_2 when guid_2.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary)):
                case Guid guid_3 when guid_3.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.b)):
                case Guid guid_4 when guid_4.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.d)):
                case Guid guid_5 when guid_5.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.E)):
                case Guid guid_6 when guid_6.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.e)):
                case Guid guid_7 when guid_7.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.F)):
                case Guid guid_8 when guid_8.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.A)):
                case Guid guid_9 when guid_9.Equals(RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.C)):
                    isPublicOfferButtonNeeded = false;
                    break;
            }

            // forBroadcast is always true here, so the broadcast variants inside BuildProcedureText apply.
            sb.Append(BuildProcedureText(aa.IdentifierValue4, aa.B, aa.A, true, isPublicOfferButtonNeeded));

            // Defaults to aOQ. It becomes the DateValue10 short date plus Ti only when Column17 is
            // set.
            string commissionTradeDate = StringTable.aOQ();
            if (!aa.IsColumn17Null())
                commissionTradeDate = aa.DateValue10.ToShortDateString() + StringTable.Ti();

            RecordHelper.OwnershipType2 trade_type = RecordHelper.FindAssetType((aa.a), null);

            // Uses Column25 when it is set, otherwise joins organizer Columns 07, 06, 08 and 09.
            string Selling = string.Empty;
            if (!lotOrganizerData.IsColumn25Null())
            {
                Selling = lotOrganizerData.Column25;
            }
            else
            {
                Selling = TextUtils.JoinWithSeparators(lotOrganizerData.Column07, lotOrganizerData.Column06, lotOrganizerData.Column08, lotOrganizerData.Column09);
            }

            // Each appended tail starts with Environment.NewLine and ends with BJ. A/C adds the
            // name B and Selling plus a date/time line. The four sale types add the commission
            // date and genitive B. E adds the genitive full name and an unconditional date line.
            // e/F add the commission line, and the date line only when Column04 is set.
            switch (trade_type)
            {
                case RecordHelper.OwnershipType2.A:
                case RecordHelper.OwnershipType2.C:
                    sb.Append(Environment.NewLine + StringTable.aOz() +
                        lotDto.B + StringTable.aoA() + Selling + StringTable.BJ());

                    sb.Append(Environment.NewLine +
                        StringTable.aoa() + tradeDate + StringTable.aoB() + hour + StringTable.aob() + minutes + StringTable.aoC() + procedureType + StringTable.BJ());

                    break;

                case RecordHelper.OwnershipType2.Secondary:
                case RecordHelper.OwnershipType2.b:
                case RecordHelper.OwnershipType2.Primary:
                case RecordHelper.OwnershipType2.d:
                    sb.Append(Environment.NewLine +
                        StringTable.aoc() + commissionTradeDate + StringTable.aoD() +
                        TextUtils.DeclinePhrase(lotDto.B, Padezh.Genitive) + StringTable.aod() + Selling + StringTable.BJ());

                    break;

                case RecordHelper.OwnershipType2.E:
                    var lotDtoFIO = FioDeclensionFormatter.DeclineFioInfo(lotDto, null, null);
                    sb.Append(Environment.NewLine +
                        StringTable.aoE() + DeclensionExtensions.DeclineFullName(lotDtoFIO, Padezh.Genitive) + StringTable.aoe() + Selling + StringTable.BJ() + Environment.NewLine + StringTable.aoa() + tradeDate + StringTable.aoB() + hour +
                                  StringTable.aob() + minutes +
                                  StringTable.aoC() + procedureType + StringTable.BJ());
                    break;

                case RecordHelper.OwnershipType2.e:
                case RecordHelper.OwnershipType2.F:
                    var lotDtoFIO1 = FioDeclensionFormatter.DeclineFioInfo(lotDto, null, null);
                    sb.Append(Environment.NewLine +
                        StringTable.aoc() + commissionTradeDate + StringTable.aoF() + DeclensionExtensions.DeclineFullName(lotDtoFIO1, Padezh.Genitive) + StringTable.aof() + Selling + StringTable.BJ());
                    if (!(aa.IsColumn04Null()))
                    {
                        sb.Append(Environment.NewLine + StringTable.aoa() +
                                  tradeDate + StringTable.aoB() + hour + StringTable.aob() + minutes + StringTable.aoC() + procedureType + StringTable.BJ());
                    }

                    break;
            }

            return sb.ToString();
        }


        private static string ToGenitiveCase(string aa)
        {
            // Declension happens only when AppConfig's UseProxyCredentials flag is set. A null
            // analysis result leaves the input unchanged.
            if (AppConfig.k().UseProxyCredentials)
            {
                IСклоняемое lotMorpherResult = new Склонятель().Проанализировать(aa);
                if (lotMorpherResult != null)
                    aa = lotMorpherResult.Родительный;
            }

            return aa;
        }



        /// <summary>
        /// Loads the trade by aa. When Column38 is set, it loads the contact row by
        /// IdentifierValue8 and reads fields only if the row count is positive. It returns a
        /// Record4 typed as object, holding (short, full, joined parts, id). Every field stays
        /// empty, or Guid.Empty for the id, when a guard fails.
        /// </summary>
        public static object GetFoundationDetails(Guid aa)
        {
            ManagerProcedureDataSet.ManagerProcedureRow trade = LoadByIdentifier((aa)).A[0];
            string short_stanish = string.Empty;
            string fiu = string.Empty;
            string full_stanish = string.Empty;
            Guid id_stanish = Guid.Empty;
            if (!trade.IsColumn38Null())
            {
                BankContactCollection sdsd = AddressRepository.LoadByKey((trade.IdentifierValue8), null, null);

                if (sdsd.A.ab > 0)
                {
                    // Короткая форма
                    short_stanish = sdsd.A[0].h;
                    id_stanish = sdsd.A[0].A;

                    // Each part is taken only when its null-check is false and the value is
                    // non-empty. The parts are joined in the order F, f, G, g.
                    string r_f1 = string.Empty, r_f2 = string.Empty, r_f3 = string.Empty, r_f4 = string.Empty;
                    if (!(sdsd.A[0].ak()) && !string.IsNullOrEmpty(sdsd.A[0].F))
                        r_f1 = sdsd.A[0].F;

                    if (!(sdsd.A[0].an()) && !string.IsNullOrEmpty(sdsd.A[0].g))
                        r_f2 = sdsd.A[0].g;

                    if (!(sdsd.A[0].al()) && !string.IsNullOrEmpty(sdsd.A[0].f))
                        r_f3 = sdsd.A[0].f;

                    if (!(sdsd.A[0].am()) && !string.IsNullOrEmpty(sdsd.A[0].G))
                        r_f4 = sdsd.A[0].G;

                    fiu = TextUtils.JoinParts(r_f1, r_f3, r_f4, r_f2, TextUtils.JoinMode.Standard);
                    //двумя способами получаем
                    if (!string.IsNullOrEmpty(sdsd.A[0].x))
                    {
                        full_stanish = sdsd.A[0].x;

                    }
                    else
                    {
                        full_stanish = sdsd.A[0].h;

                    }
                }
            }
            return new Record4<string, string, string, Guid>(short_stanish, full_stanish, fiu, id_stanish);
        }


        /// <summary>
        /// Performs the same extraction as GetFoundationDetails, but the contact key is the r value
        /// of the debtor linked to the trade's B. It is guarded by Bw() instead of Column38. Both
        /// first-row lookups on the trade and the debtor are unguarded.
        /// </summary>
        public static object GetProcedureFoundationDetails(Guid aa)
        {
            CompanyInfo select_lot_dto = DebtorRepository.LoadDebtorDefault((LoadByIdentifier((aa)).A[0].B)).A[0];
            string short_stanish = string.Empty;
            string fiu = string.Empty;
            string full_stanish = string.Empty;
            Guid id_stanish = Guid.Empty;
            if (!select_lot_dto.Bw())
            {
                BankContactCollection sdsd = AddressRepository.LoadByKey((select_lot_dto.r), null, null);

                if (sdsd.A.ab > 0)
                {
                    // Короткая форма
                    short_stanish = sdsd.A[0].h;
                    id_stanish = sdsd.A[0].A;

                    string r_f1 = string.Empty, r_f2 = string.Empty, r_f3 = string.Empty, r_f4 = string.Empty;
                    if (!(sdsd.A[0].ak()) && !string.IsNullOrEmpty(sdsd.A[0].F))
                        r_f1 = sdsd.A[0].F;

                    if (!(sdsd.A[0].an()) && !string.IsNullOrEmpty(sdsd.A[0].g))
                        r_f2 = sdsd.A[0].g;

                    if (!(sdsd.A[0].al()) && !string.IsNullOrEmpty(sdsd.A[0].f))
                        r_f3 = sdsd.A[0].f;

                    if (!(sdsd.A[0].am()) && !string.IsNullOrEmpty(sdsd.A[0].G))
                        r_f4 = sdsd.A[0].G;

                    fiu = TextUtils.JoinParts(r_f1, r_f3, r_f4, r_f2, TextUtils.JoinMode.Standard);
                    //двумя способами получаем
                    if (!string.IsNullOrEmpty(sdsd.A[0].x))
                    {
                        full_stanish = sdsd.A[0].x;

                    }
                    else
                    {
                        full_stanish = sdsd.A[0].h;

                    }
                }
            }
            return new Record4<string, string, string, Guid>(short_stanish, full_stanish, fiu, id_stanish);
        }
    }
}
