/*
 * Builds the "foundation" paragraph of a report as plain text from the current procedure, debtor
 * and manager rows. Each builder reads row 0 of Loans().Procedures and, depending on the variant,
 * the first debtor in Items() and the first manager in Taxes(). It then appends StringTable
 * fragments to a StringBuilder in a fixed order: court, dates and case number, debtor, procedure
 * wording, manager, and organization. BuildFoundationFull and BuildFoundationWithSessionTime take
 * their procedure wording, role text and separator from GetProcedureData, while
 * BuildFoundationShort carries its own reduced copy of that mapping. Every builder returns null
 * when there is no procedure row.
 */
using System;
using System.Data;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using App.Resources;

namespace Reports {
public abstract partial class ReportBase {
    /// <summary>
    /// Assembles the court clause, ownership and status text, an optional debtor clause, the
    /// manager clause and an optional secondary-court clause. It returns null with no procedure
    /// row. It returns an empty string when the procedure's contact key loads no contacts, because
    /// all appending happens inside that check. includeDebtor turns the debtor details on or off,
    /// and includeManagerDetails adds the organization, contacts and address.
    /// </summary>
    [Obsolete("Use PrepareFoundation(...)")]
    private string BuildFoundation(Guid productId, bool includeDebtor, bool includeManagerDetails, bool extended = false) {
        // Only the first procedure row is ever read, so the result describes Procedures[0] even
        // when more rows exist.
        if (Loans().Procedures.Count > 0) {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            // The sale flag later replaces the status text and adds trade dates. The
            // personal-or-special flag only matters in the joint-ownership debtor branch.
            bool isSale = global::App.Data4.RecordHelper.IsGuidOfType(Loans().Procedures[0].TypeId, global::App.Data4.RecordHelper.OwnershipType2.PersonalSale);
            bool isPersonalOrSpecial = global::App.Data4.RecordHelper.IsGuidOfType(Loans().Procedures[0].TypeId, global::App.Data4.RecordHelper.OwnershipType2.Personal) || global::App.Data4.RecordHelper.IsGuidOfType(Loans().Procedures[0].TypeId, global::App.Data4.RecordHelper.OwnershipType2.Special);
            global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure = Loans().Procedures[0];
            // Contacts are loaded by the procedure's IdentifierValue2. The first contact's name
            // supplies the court name here and the secondary-court name when ShortValue2 is 1.
            global::CreditorRegistry.BankContactCollection contacts = global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);
            // statusText appears after the sole-ownership text and again after StatusPrefix in the
            // joint debtor branch. For sale procedures it becomes the fixed sale status instead of
            // GetContractStatus.
            string statusText = GetContractStatus();
            if (isSale) {
                statusText = StringTable.SaleStatusText();
            }
            // Without at least one contact nothing is appended, so the method returns an empty
            // string rather than null.
            if (contacts.Contacts.Count > 0) {
                bool isJoint = global::App.Data4.RecordHelper.IsJointOwnershipInDb(procedure.TypeId);
                // The court name is put in the ablative case. The same string is later passed to
                // DescribeTradeDates for sale procedures.
                string courtName = global::AmaCore.TextUtils.DeclinePhrase(global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).Contacts[0].Name, OBVEVO.Domain.Declension.Padezh.Ablative);
                // ShortValue1 picks the court wording. Values 0 and 1 use the loaded contact name
                // and 2 uses OtherCourtName. Any other value appends no court clause, so the text
                // goes straight to the number prefix.
                switch (procedure.ShortValue1) {
                    case 1:
                        text.Append(courtName).Append(StringTable.Separator());
                        text.Append(StringTable.FoundationCourtText1());
                        break;
                    case 0:
                        text.Append(courtName).Append(StringTable.Separator());
                        text.Append(StringTable.FoundationCourtText0());
                        break;
                    case 2:
                        text.Append(global::AmaCore.TextUtils.DeclinePhrase(procedure.OtherCourtName, OBVEVO.Domain.Declension.Padezh.Ablative)).Append(StringTable.Separator());
                        text.Append(StringTable.FoundationCourtText2());
                        break;
                }
                text.Append(StringTable.NumberPrefix());
                text.Append(procedure.CaseNumber);
                // The first date uses the current culture's short date format, wrapped in
                // DatePrefix and DateSuffix.
                text.Append(StringTable.DatePrefix()).Append(procedure.DateValue1.ToShortDateString() + StringTable.DateSuffix());
                // The second date is added only when Column36 is non-null; the value printed is
                // DateValue13.
                if (!procedure.IsColumn36Null()) {
                    text.Append(StringTable.SecondDatePrefix());
                    text.Append(procedure.DateValue13.ToShortDateString()).Append(StringTable.SecondDateSuffix());
                }
                // IIf evaluates both branches and returns an object that Append converts with
                // ToString. Joint ownership prints its text with no status. Sole ownership prints
                // its text followed by statusText.
                text.Append(Microsoft.VisualBasic.Interaction.IIf(isJoint, StringTable.JointOwnershipText(), StringTable.SoleOwnershipText())).Append(Microsoft.VisualBasic.Interaction.IIf(isJoint, string.Empty, statusText)).Append(StringTable.ClauseSeparator());
                // KindText is null-checked before it is read. CompareString with textCompare false
                // is a binary (case-sensitive) comparison, so the note is added only on an exact
                // match with the marker.
                if (!procedure.IsKindTextNull() && Microsoft.VisualBasic.CompilerServices.Operators.CompareString(procedure.KindText, StringTable.KindTextMarker(), false) == 0) {
                    text.Append(StringTable.KindTextNote());
                }
                // Joint ownership names the subject by the genitive full name, otherwise by the
                // first item name.
                text.Append(Microsoft.VisualBasic.Interaction.IIf(isJoint, GetFullNameGenitive(), GetFirstItemName()));
                // Debtors are loaded from the repository by the procedure's DebtorId, not taken
                // from Items().
                global::DataSync.DebtorTable debtors = global::DataAccess.DebtorRepository.LoadDebtorDefault(procedure.DebtorId);
                // The debtor clause needs both a loaded debtor row and includeDebtor. If either is
                // missing, DefaultDebtorText is appended instead.
                if (debtors.Debtors.Count > 0 && includeDebtor != false) {
                    if (isJoint) {
                        // Each court-decision field starts as MissingValue and is replaced only
                        // when its column is non-null. All four values feed the positional
                        // DebtorDecisionFormat.
                        string decisionDate = StringTable.MissingValue();
                        if (!debtors.Debtors[0].IsDecisionDateNull()) {
                            // The decision date is turned into a short date string and parsed back
                            // before long formatting, which drops any time-of-day part.
                            decisionDate = global::AmaCore.CommonHelpers.FormatDate(Microsoft.VisualBasic.CompilerServices.Conversions.ToDate(debtors.Debtors[0].DecisionDate.ToShortDateString()), global::AmaCore.CommonHelpers.DateMode.Long);
                        }
                        string decisionNumber = StringTable.MissingValue();
                        if (!debtors.Debtors[0].IsDecisionNumberNull()) {
                            decisionNumber = debtors.Debtors[0].DecisionNumber;
                        }
                        string courtTitle = StringTable.MissingValue();
                        if (!debtors.Debtors[0].IsCourtNameNull()) {
                            courtTitle = debtors.Debtors[0].CourtName;
                        }
                        text.Append(string.Format(StringTable.DebtorDecisionFormat(), decisionDate, decisionNumber, courtTitle, debtors.Debtors[0].TaxId));
                        // The address falls back from the four joined parts, to AddressText, to
                        // MissingValue. For example, if all parts and AddressText are empty, the
                        // clause shows MissingValue.
                        string address = global::AmaCore.TextUtils.JoinParts(debtors.Debtors[0].AddressPart1, debtors.Debtors[0].AddressPart2, debtors.Debtors[0].AddressPart3, debtors.Debtors[0].AddressPart4, global::AmaCore.TextUtils.JoinMode.Standard);
                        if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(address, string.Empty, false) == 0) {
                            address = debtors.Debtors[0].AddressText;
                            if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(address, string.Empty, false) == 0) {
                                address = StringTable.MissingValue();
                            }
                        }
                        text.Append(string.Format(StringTable.DebtorAddressFormat(), address));
                        if (isJoint) {
                            string debtorName = BuildDebtorName(debtors.Debtors[0]);
                            // The debtor name clause is added only when BuildDebtorName returns a
                            // non-empty string.
                            if (!string.IsNullOrEmpty(debtorName)) {
                                text.AppendFormat(StringTable.DebtorNameFormat(), debtorName);
                            }
                        }
                        text.Append(StringTable.ClauseEnd());
                        // The status is written here because the ownership clause at the start
                        // left it out for joint ownership.
                        text.Append(StringTable.StatusPrefix()).Append(statusText);
                        // Sale procedures end the debtor clause with trade dates built from the
                        // ablative court name. Personal or special procedures get
                        // DefaultDebtorText, and other types add nothing.
                        if (isSale) {
                            text.Append(global::DataSync.ProcedureService.DescribeTradeDates(Loans().Procedures[0], courtName));
                        } else if (isPersonalOrSpecial) {
                            text.Append(StringTable.DefaultDebtorText());
                        }
                    } else {
                        // In the non-joint branch the tax id and registration number are
                        // concatenated straight into one string between their labels.
                        text.Append(StringTable.PersonPrefix()).Append(GetFirstPersonName());
                        text.Append(StringTable.TaxIdLabel() + debtors.Debtors[0].TaxId + StringTable.RegistrationNumberLabel() + debtors.Debtors[0].RegistrationNumber);
                        text.Append(StringTable.PersonSuffix());
                    }
                } else {
                    text.Append(StringTable.DefaultDebtorText());
                }
                // The manager part is built whether or not a debtor clause was written.
                string salutation = GetSalutation();
                // Taxes() is assumed to hold at least one manager row; no count is checked before
                // indexing.
                global::CreditorRegistry.ManagerDataSet.ManagerRow manager = Taxes().Managers[0];
                // Manager columns are read by names from StringTable. A DBNull value prints
                // NotSpecified instead.
                string membership = string.Format(StringTable.ManagerMembershipFormat(), manager.Column30, Microsoft.VisualBasic.Interaction.IIf(Microsoft.VisualBasic.Information.IsDBNull(manager[StringTable.ManagerColumn1()]), StringTable.NotSpecified(), manager[StringTable.ManagerColumn1()]));
                string contactsText = string.Format(StringTable.ManagerContactsFormat(), Microsoft.VisualBasic.Interaction.IIf(Microsoft.VisualBasic.Information.IsDBNull(manager[StringTable.ManagerColumn2()]), StringTable.NotSpecified(), manager[StringTable.ManagerColumn2()]), Microsoft.VisualBasic.Interaction.IIf(Microsoft.VisualBasic.Information.IsDBNull(manager[StringTable.ManagerColumn3()]), StringTable.NotSpecified(), manager[StringTable.ManagerColumn3()]));
                // The contract type is printed with only its first character upper-cased, which
                // requires GetContractType to return at least one character.
                text.Append(GetContractType()[0].ToString().ToUpper());
                text.Append(GetContractType().Substring(1)).Append(StringTable.Separator());
                text.Append(Microsoft.VisualBasic.Interaction.IIf(isJoint, GetFullNameGenitive(), GetFirstItemName())).Append(StringTable.Separator());
                text.Append(salutation);
                text.Append(GetAbbreviatedName(false));
                text.Append(membership);
                // With manager details, the organization name is declined in the genitive.
                // Column36 is used when it is non-null and non-empty, otherwise Column16. Contacts
                // and the Column18 address follow.
                if (includeManagerDetails) {
                    text.Append(StringTable.OrganizationPrefix());
                    if (!manager.IsColumn36Null() && !string.IsNullOrEmpty(manager.Column36)) {
                        text.Append(global::DataAccess.DebtorRepository2.DeclineName(manager.Column36, OBVEVO.Domain.Declension.Padezh.Genitive)).Append(StringTable.NameSuffix());
                    } else {
                        text.Append(global::DataAccess.DebtorRepository2.DeclineName(manager.Column16, OBVEVO.Domain.Declension.Padezh.Genitive)).Append(StringTable.NameSuffix());
                    }
                    text.Append(StringTable.ContactsPrefix());
                    text.Append(contactsText);
                    text.Append(StringTable.AddressPrefix() + manager.Column18 + StringTable.StatementEnd());
                }
                // A ShortValue2 of -1, or a settled first procedure, closes the paragraph with no
                // secondary-court clause.
                if (procedure.ShortValue2 == -1) {
                    text.Append(StringTable.ParagraphEnd());
                } else if (IsSettled(Loans().Procedures[0])) {
                    text.Append(StringTable.ParagraphEnd());
                } else {
                    text.Append(StringTable.LocalText487());
                    // Cases 0 and 2 decline SecondaryCourtName and case 1 declines the first
                    // contact's name, all in the genitive. Any other value skips the court wording
                    // but still appends the ruling date and secondary case number.
                    switch (procedure.ShortValue2) {
                        case 2:
                            text.Append(StringTable.SecondaryKindText2()).Append(global::AmaCore.TextUtils.DeclinePhrase(procedure.SecondaryCourtName, OBVEVO.Domain.Declension.Padezh.Genitive) + StringTable.Separator());
                            break;
                        case 1:
                            text.Append(StringTable.SecondaryKindText1()).Append(global::AmaCore.TextUtils.DeclinePhrase(contacts.Contacts[0].Name, OBVEVO.Domain.Declension.Padezh.Genitive) + StringTable.Separator());
                            break;
                        case 0:
                            text.Append(StringTable.SecondaryKindText0()).Append(global::AmaCore.TextUtils.DeclinePhrase(procedure.SecondaryCourtName, OBVEVO.Domain.Declension.Padezh.Genitive) + StringTable.Separator());
                            break;
                    }
                    text.Append(StringTable.RulingDatePrefix());
                    // DateValue3 is formatted in long date mode, unlike the short dates used in
                    // the first clause.
                    text.Append(global::AmaCore.CommonHelpers.FormatDate(procedure.DateValue3, global::AmaCore.CommonHelpers.DateMode.Long) + StringTable.Separator());
                    text.Append(StringTable.NumberPrefix());
                    text.Append(procedure.SecondaryCaseNumber);
                    text.Append(StringTable.ParagraphEnd());
                }
            }
            return text.ToString();
        }
        return null;
    }

    /// <summary>
    /// Builds the full foundation: court and dates, case number, the debtor block, procedure
    /// wording, the date line, manager details and an organization block. After the procedure count
    /// check, it indexes the first debtor, the first manager and the first loaded contact with no
    /// further checks.
    /// </summary>
    [Obsolete("Use PrepareFoundationFull2(...)")]
    private string BuildFoundationFull(Guid productId) {
        if (Loans().Procedures.Count > 0) {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            global::DataSync.DebtorTable.DebtorRow debtor = Items().Debtors[0];
            global::CreditorRegistry.ManagerDataSet.ManagerRow manager = Taxes().Managers[0];
            global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure = Loans().Procedures[0];
            bool isPersonal = global::App.Data4.RecordHelper.IsGuidOfType(procedure.TypeId, global::App.Data4.RecordHelper.OwnershipType2.Personal);
            bool isSpecial = global::App.Data4.RecordHelper.IsGuidOfType(procedure.TypeId, global::App.Data4.RecordHelper.OwnershipType2.Special);
            bool isSale = global::App.Data4.RecordHelper.IsGuidOfType(procedure.TypeId, global::App.Data4.RecordHelper.OwnershipType2.PersonalSale);
            // Unlike BuildFoundation, there is no contact count check here, and the court name is
            // in the genitive case.
            string courtName = global::AmaCore.TextUtils.DeclinePhrase(global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).Contacts[0].Name, OBVEVO.Domain.Declension.Padezh.Genitive);
            bool isGroupOne = IsGroupOneProduct(productId);
            // && binds tighter than ||, so the manager block is skipped only for group-two
            // products that are either outside group one or neither personal nor special. For
            // example, a group-two, group-one, personal product gives false and keeps the block. A
            // product outside group two always keeps it.
            bool skipManager = IsGroupTwoProduct(productId) && (!isGroupOne || !isPersonal && !isSpecial);
            // Same ShortValue1 mapping as BuildFoundation, using the full wording; values other
            // than 0, 1 or 2 add no court text.
            switch (procedure.ShortValue1) {
                case 1:
                    text.Append(StringTable.FullCourtText1()).Append(courtName);
                    break;
                case 0:
                    text.Append(StringTable.FullCourtText0()).Append(courtName);
                    break;
                case 2:
                    text.Append(StringTable.FullCourtText2()).Append(global::AmaCore.TextUtils.DeclinePhrase(procedure.OtherCourtName, OBVEVO.Domain.Declension.Padezh.Genitive));
                    break;
            }
            text.Append(StringTable.DatePrefix()).Append(procedure.DateValue1.ToShortDateString() + StringTable.FullDateSuffix());
            if (!procedure.IsColumn36Null()) {
                text.Append(StringTable.FullSecondDatePrefix());
                text.Append(procedure.DateValue13.ToShortDateString()).Append(StringTable.FullSecondDateSuffix());
            }
            text.Append(StringTable.CaseNumberPrefix()).Append(procedure.CaseNumber);
            string procedureText = string.Empty;
            string actText = string.Empty;
            string roleText = string.Empty;
            string separator = StringTable.Separator();
            // The asset type found from TypeId drives GetProcedureData. For an unmatched kind the
            // three texts stay empty and the separator stays Separator.
            global::App.Data4.RecordHelper.OwnershipType2 procedureKind = global::App.Data4.RecordHelper.FindAssetType(procedure.TypeId, null);
            GetProcedureData(procedureKind, ref procedureText, ref actText, ref roleText, ref separator);
            // The separator is ClauseSeparator for organization and special kinds, otherwise
            // Separator.
            text.Append(separator);
            // Personal, special and sale procedures describe the debtor through
            // BuildDebtorDetails. Other types list the name, registration, tax id and
            // compact-joined address.
            if (isSpecial || isPersonal || isSale) {
                text.Append(BuildDebtorDetails(debtor, isPersonal, isSale, isGroupOne));
            } else {
                text.Append(debtor.Name);
                // A missing registration falls back to EmptyPlaceholder, while a missing tax id
                // falls back to UnknownPlaceholder.
                text.Append(StringTable.RegistrationLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(debtor, StringTable.LocalText703(), StringTable.EmptyPlaceholder()));
                text.Append(StringTable.TaxIdLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(debtor, StringTable.LocalText702(), StringTable.UnknownPlaceholder()));
                text.Append(StringTable.AddressLabel());
                text.Append(global::AmaCore.TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, global::AmaCore.TextUtils.JoinMode.Compact)).Append(StringTable.ClauseEnd());
            }
            // Only the product whose id is made by GuidFromLong from this constant gets the extra
            // note.
            if (productId == global::AmaCore.CommonHelpers.GuidFromLong(10617L)) {
                text.Append(StringTable.SpecialProductNote());
            }
            text.Append(procedureText);
            // Sale procedures append the trade dates straight after the procedure wording, before
            // the date line.
            if (isSale) {
                text.Append(global::DataSync.ProcedureService.DescribeTradeDates(procedure, courtName));
            }
            // The final argument is true only in this variant; the session and short variants pass
            // false.
            text.Append(BuildDateLine(procedure, actText, courtName, true));
            // IIf needs Column05 as a Boolean. When it is true the title format gets an empty
            // insert, otherwise LocalText538.
            text.Append(string.Format(StringTable.ManagerTitleFormat(), Microsoft.VisualBasic.Interaction.IIf(manager.Column05, string.Empty, StringTable.LocalText538()))).Append(GetAbbreviatedName(false));
            text.Append(StringTable.ManagerTaxIdLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.LocalText702(), StringTable.UnknownPlaceholder()));
            text.Append(StringTable.ManagerColumn1Label()).Append(global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.ManagerColumn1(), StringTable.EmptyPlaceholder()));
            // Group-one products print fixed manager text. Other products print the appointment
            // wording around roleText from GetProcedureData, which is empty for unmatched kinds.
            if (!skipManager) {
                if (isGroupOne) {
                    text.Append(StringTable.GroupOneManagerText());
                } else {
                    text.Append(StringTable.ManagerAppointmentPrefix()).Append(roleText + StringTable.ManagerAppointmentSuffix());
                }
                // The manager address falls back from ManagerColumn4, to Column07, Column06,
                // Column08 and Column09 joined in that order, and then to UnknownPlaceholder.
                string managerAddress = global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.ManagerColumn4(), string.Empty);
                if (string.IsNullOrEmpty(managerAddress)) {
                    managerAddress = global::AmaCore.TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, global::AmaCore.TextUtils.JoinMode.Compact);
                }
                if (string.IsNullOrEmpty(managerAddress)) {
                    managerAddress = StringTable.UnknownPlaceholder();
                }
                text.Append(managerAddress);
            }
            // StatementEnd is written even when the manager block was skipped.
            text.Append(StringTable.StatementEnd());
            string organizationName;
            // A null Column36 declines Column16 as a phrase. Otherwise Column36 is declined as a
            // name, with no emptiness check unlike BuildFoundation.
            if (manager.IsColumn36Null()) {
                organizationName = global::AmaCore.TextUtils.DeclinePhrase(manager.Column16, OBVEVO.Domain.Declension.Padezh.Genitive);
            } else {
                organizationName = global::DataAccess.DebtorRepository2.DeclineName(manager.Column36, OBVEVO.Domain.Declension.Padezh.Genitive);
            }
            text.Append(StringTable.Separator() + Microsoft.VisualBasic.Strings.Chr(150) + StringTable.OrganizationLabel() + organizationName);
            text.Append(StringTable.RegistrationLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.ManagerColumn3(), StringTable.EmptyPlaceholder()));
            text.Append(StringTable.TaxIdLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.ManagerColumn2(), StringTable.UnknownPlaceholder()));
            text.Append(StringTable.AddressLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.ManagerColumn5(), StringTable.UnknownPlaceholder()));
            // FullFoundationEnd closes the text; nothing is added after the organization address.
            text.Append(StringTable.FullFoundationEnd());
            return text.ToString();
        }
        return null;
    }

    /// <summary>
    /// Follows the same steps as BuildFoundationFull with four differences. The non-personal debtor
    /// address ends with SessionAddressEnd, and there is no special-product note. The date line is
    /// built with false, and a session clause is appended at the end. The same row and contact
    /// preconditions apply.
    /// </summary>
    [Obsolete("Use PrepareFoundationWithSessionTime2(...)")]
    private string BuildFoundationWithSessionTime(Guid productId) {
        if (Loans().Procedures.Count > 0) {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            global::DataSync.DebtorTable.DebtorRow debtor = Items().Debtors[0];
            global::CreditorRegistry.ManagerDataSet.ManagerRow manager = Taxes().Managers[0];
            global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure = Loans().Procedures[0];
            bool isPersonal = global::App.Data4.RecordHelper.IsGuidOfType(procedure.TypeId, global::App.Data4.RecordHelper.OwnershipType2.Personal);
            bool isSpecial = global::App.Data4.RecordHelper.IsGuidOfType(procedure.TypeId, global::App.Data4.RecordHelper.OwnershipType2.Special);
            bool isSale = global::App.Data4.RecordHelper.IsGuidOfType(procedure.TypeId, global::App.Data4.RecordHelper.OwnershipType2.PersonalSale);
            string courtName = global::AmaCore.TextUtils.DeclinePhrase(global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).Contacts[0].Name, OBVEVO.Domain.Declension.Padezh.Genitive);
            bool isGroupOne = IsGroupOneProduct(productId);
            // Same manager-skip rule as the full variant: skipped only for group-two products
            // outside group one, or whose procedure is neither personal nor special.
            bool skipManager = IsGroupTwoProduct(productId) && (!isGroupOne || !isPersonal && !isSpecial);
            switch (procedure.ShortValue1) {
                case 1:
                    text.Append(StringTable.FullCourtText1()).Append(courtName);
                    break;
                case 0:
                    text.Append(StringTable.FullCourtText0()).Append(courtName);
                    break;
                case 2:
                    text.Append(StringTable.FullCourtText2()).Append(global::AmaCore.TextUtils.DeclinePhrase(procedure.OtherCourtName, OBVEVO.Domain.Declension.Padezh.Genitive));
                    break;
            }
            text.Append(StringTable.DatePrefix()).Append(procedure.DateValue1.ToShortDateString() + StringTable.FullDateSuffix());
            if (!procedure.IsColumn36Null()) {
                text.Append(StringTable.FullSecondDatePrefix());
                text.Append(procedure.DateValue13.ToShortDateString()).Append(StringTable.FullSecondDateSuffix());
            }
            text.Append(StringTable.CaseNumberPrefix()).Append(procedure.CaseNumber);
            string procedureText = string.Empty;
            string actText = string.Empty;
            string roleText = string.Empty;
            string separator = StringTable.Separator();
            global::App.Data4.RecordHelper.OwnershipType2 procedureKind = global::App.Data4.RecordHelper.FindAssetType(procedure.TypeId, null);
            // Shares GetProcedureData with the full variant, so both produce the same procedure
            // wording, role text and separator for a given kind.
            GetProcedureData(procedureKind, ref procedureText, ref actText, ref roleText, ref separator);
            text.Append(separator);
            if (isSpecial || isPersonal || isSale) {
                text.Append(BuildDebtorDetails(debtor, isPersonal, isSale, isGroupOne));
            } else {
                text.Append(debtor.Name);
                text.Append(StringTable.RegistrationLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(debtor, StringTable.LocalText703(), StringTable.EmptyPlaceholder()));
                text.Append(StringTable.TaxIdLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(debtor, StringTable.LocalText702(), StringTable.UnknownPlaceholder()));
                text.Append(StringTable.AddressLabel());
                text.Append(global::AmaCore.TextUtils.JoinParts(debtor.AddressPart1, debtor.AddressPart2, debtor.AddressPart3, debtor.AddressPart4, global::AmaCore.TextUtils.JoinMode.Compact));
                // This closing replaces the ClauseEnd used by the full variant after the debtor
                // address.
                text.Append(StringTable.SessionAddressEnd());
            }
            text.Append(procedureText);
            if (isSale) {
                text.Append(global::DataSync.ProcedureService.DescribeTradeDates(procedure, courtName));
            }
            // Passing false here is one of the differences from the full variant's date line.
            text.Append(BuildDateLine(procedure, actText, courtName, false));
            text.Append(string.Format(StringTable.ManagerTitleFormat(), Microsoft.VisualBasic.Interaction.IIf(manager.Column05, string.Empty, StringTable.LocalText538()))).Append(GetAbbreviatedName(false));
            text.Append(StringTable.ManagerTaxIdLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.LocalText702(), StringTable.UnknownPlaceholder()));
            text.Append(StringTable.ManagerColumn1Label()).Append(global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.ManagerColumn1(), StringTable.EmptyPlaceholder()));
            if (!skipManager) {
                if (isGroupOne) {
                    text.Append(StringTable.GroupOneManagerText());
                } else {
                    text.Append(StringTable.ManagerAppointmentPrefix()).Append(roleText + StringTable.ManagerAppointmentSuffix());
                }
                // The manager address falls back in the same order as the full variant, ending at
                // UnknownPlaceholder.
                string managerAddress = global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.ManagerColumn4(), string.Empty);
                if (string.IsNullOrEmpty(managerAddress)) {
                    managerAddress = global::AmaCore.TextUtils.JoinParts(manager.Column07, manager.Column06, manager.Column08, manager.Column09, global::AmaCore.TextUtils.JoinMode.Compact);
                }
                if (string.IsNullOrEmpty(managerAddress)) {
                    managerAddress = StringTable.UnknownPlaceholder();
                }
                text.Append(managerAddress);
            }
            text.Append(StringTable.StatementEnd());
            string organizationName;
            if (manager.IsColumn36Null()) {
                organizationName = global::AmaCore.TextUtils.DeclinePhrase(manager.Column16, OBVEVO.Domain.Declension.Padezh.Genitive);
            } else {
                organizationName = global::DataAccess.DebtorRepository2.DeclineName(manager.Column36, OBVEVO.Domain.Declension.Padezh.Genitive);
            }
            text.Append(StringTable.Separator() + Microsoft.VisualBasic.Strings.Chr(150) + StringTable.OrganizationLabel() + organizationName);
            text.Append(StringTable.RegistrationLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.ManagerColumn3(), StringTable.EmptyPlaceholder()));
            text.Append(StringTable.TaxIdLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.ManagerColumn2(), StringTable.UnknownPlaceholder()));
            text.Append(StringTable.AddressLabel()).Append(global::DataSync.ProcedureService.GetRowValueText(manager, StringTable.ManagerColumn5(), StringTable.UnknownPlaceholder()));
            text.Append(StringTable.FullFoundationEnd());
            // The session clause defaults to EmptyPlaceholder. The gate is Column04 being
            // non-null, while the time and date printed come from DateValue6.
            string sessionText = StringTable.EmptyPlaceholder();
            if (!procedure.IsColumn04Null()) {
                sessionText = string.Format(StringTable.SessionTimeFormat(), procedure.DateValue6.ToShortTimeString(), procedure.DateValue6.ToShortDateString());
            }
            // The session text is inserted through SessionFormat after FullFoundationEnd, so it is
            // the last part of the output.
            text.AppendFormat(StringTable.SessionFormat(), sessionText);
            return text.ToString();
        }
        return null;
    }

    /// <summary>
    /// Maps a procedure kind to its procedure wording, act text and role text. Each
    /// primary/secondary pair shares one mapping. Organization and special kinds also switch the
    /// separator to ClauseSeparator, and the other matched kinds leave it as passed. Unmatched
    /// kinds return at once and leave every ref argument unchanged, so callers must set the
    /// defaults first.
    /// </summary>
    [Obsolete("Use GetProcedureDataForFoundationFull2(...)")]
    private void GetProcedureData(global::App.Data4.RecordHelper.OwnershipType2 procedureKind, ref string procedureText, ref string actText, ref string roleText, ref string separator) {
        switch (procedureKind) {
            default: return;
            case global::App.Data4.RecordHelper.OwnershipType2.Secondary:
            case global::App.Data4.RecordHelper.OwnershipType2.Primary:
                procedureText = StringTable.ProcedureTextSecondary();
                actText = StringTable.ProcedureActText1();
                roleText = StringTable.ProcedureRoleText1();
                return;

            case global::App.Data4.RecordHelper.OwnershipType2.SecondaryAlt:
            case global::App.Data4.RecordHelper.OwnershipType2.PrimaryAlt:
                procedureText = StringTable.ProcedureTextSecondaryAlt();
                actText = StringTable.ProcedureActText1();
                roleText = StringTable.ProcedureRoleText1();
                return;

            case global::App.Data4.RecordHelper.OwnershipType2.SecondaryOrg:
            case global::App.Data4.RecordHelper.OwnershipType2.PrimaryOrg:
                procedureText = StringTable.ProcedureTextSecondaryOrg();
                actText = StringTable.ProcedureActText2();
                roleText = StringTable.ProcedureRoleText2();
                separator = StringTable.ClauseSeparator();
                return;

            case global::App.Data4.RecordHelper.OwnershipType2.SecondaryOrgAlt:
            case global::App.Data4.RecordHelper.OwnershipType2.PrimaryOrgAlt:
                procedureText = StringTable.ProcedureTextSecondaryOrgAlt();
                actText = StringTable.ProcedureActText3();
                roleText = StringTable.ProcedureRoleText3();
                separator = StringTable.ClauseSeparator();
                return;

            case global::App.Data4.RecordHelper.OwnershipType2.Special:
                procedureText = StringTable.ProcedureTextSpecial();
                actText = StringTable.ProcedureActText4();
                roleText = StringTable.ProcedureRoleText4();
                separator = StringTable.ClauseSeparator();
                return;

            case global::App.Data4.RecordHelper.OwnershipType2.Personal:
                // Negating a bool converted to 0 or 1 gives 0 only when UsesAlternateForm is
                // false, which picks the default form. For example, true gives -1, which is not 0,
                // so the alternate form is used. This reads the first debtor in Items(), so one
                // must exist.
                procedureText = Microsoft.VisualBasic.Interaction.IIf(-(Items().Debtors[0].UsesAlternateForm ? 1 : 0) == 0, StringTable.ProcedureFormDefault(), StringTable.ProcedureFormAlternate()) + StringTable.PersonalProcedureText();
                actText = StringTable.ProcedureActText4();
                roleText = StringTable.ProcedureRoleText4();
                return;

            case global::App.Data4.RecordHelper.OwnershipType2.PersonalSale:
                // Same form choice as the personal case, followed by the personal-sale wording.
                procedureText = Microsoft.VisualBasic.Interaction.IIf(-(Items().Debtors[0].UsesAlternateForm ? 1 : 0) == 0, StringTable.ProcedureFormDefault(), StringTable.ProcedureFormAlternate()) + StringTable.PersonalSaleProcedureText();
                actText = StringTable.ProcedureActText4();
                roleText = StringTable.ProcedureRoleText4();
                return;
        }
    }

    /// <summary>
    /// Builds the short foundation. It has no second date, no role text and no organization block.
    /// Trade dates are folded into the sale procedure wording, and the manager is loaded by the
    /// procedure's OwnerId instead of read from Taxes(). It returns null with no procedure row.
    /// </summary>
    [Obsolete("Use PrepareFoundationsShort2()")]
    private string BuildFoundationShort() {
        if (Loans().Procedures.Count > 0) {
            System.Text.StringBuilder text = new System.Text.StringBuilder();
            global::DataSync.DebtorTable.DebtorRow debtor = Items().Debtors[0];
            global::CreditorRegistry.ManagerProcedureDataSet.ManagerProcedureRow procedure = Loans().Procedures[0];
            string courtName = global::AmaCore.TextUtils.DeclinePhrase(global::DataAccess.AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null).Contacts[0].Name, OBVEVO.Domain.Declension.Padezh.Genitive);
            switch (procedure.ShortValue1) {
                case 1:
                    text.Append(StringTable.FullCourtText1()).Append(courtName);
                    break;
                case 0:
                    text.Append(StringTable.FullCourtText0()).Append(courtName);
                    break;
                case 2:
                    text.Append(StringTable.FullCourtText2()).Append(global::AmaCore.TextUtils.DeclinePhrase(procedure.OtherCourtName, OBVEVO.Domain.Declension.Padezh.Genitive));
                    break;
            }
            // Only the first date is printed; this variant never checks Column36 or shows
            // DateValue13.
            text.Append(StringTable.DatePrefix()).Append(procedure.DateValue1.ToShortDateString() + StringTable.FullDateSuffix());
            text.Append(StringTable.CaseNumberPrefix()).Append(procedure.CaseNumber);
            string procedureText = string.Empty;
            string actText = string.Empty;
            string separator = StringTable.Separator();
            global::App.Data4.RecordHelper.OwnershipType2 procedureKind = global::App.Data4.RecordHelper.FindAssetType(procedure.TypeId, null);
            // This mapping repeats GetProcedureData with the short wording tables and no role
            // text. Unmatched kinds leave both texts empty and the separator as Separator.
            switch (procedureKind) {
                case global::App.Data4.RecordHelper.OwnershipType2.Secondary:
                case global::App.Data4.RecordHelper.OwnershipType2.Primary:
                    procedureText = StringTable.ShortProcedureTextSecondary();
                    actText = StringTable.ProcedureActText1();
                    break;
                case global::App.Data4.RecordHelper.OwnershipType2.SecondaryAlt:
                case global::App.Data4.RecordHelper.OwnershipType2.PrimaryAlt:
                    procedureText = StringTable.ShortProcedureTextSecondaryAlt();
                    actText = StringTable.ProcedureActText1();
                    break;
                case global::App.Data4.RecordHelper.OwnershipType2.SecondaryOrg:
                case global::App.Data4.RecordHelper.OwnershipType2.PrimaryOrg:
                    procedureText = StringTable.ShortProcedureTextSecondaryOrg();
                    actText = StringTable.ProcedureActText2();
                    separator = StringTable.ClauseSeparator();
                    break;
                case global::App.Data4.RecordHelper.OwnershipType2.SecondaryOrgAlt:
                case global::App.Data4.RecordHelper.OwnershipType2.PrimaryOrgAlt:
                    procedureText = StringTable.ShortProcedureTextSecondaryOrgAlt();
                    actText = StringTable.ProcedureActText3();
                    separator = StringTable.ClauseSeparator();
                    break;
                case global::App.Data4.RecordHelper.OwnershipType2.Special:
                    procedureText = StringTable.ShortProcedureTextSpecial();
                    actText = StringTable.ProcedureActText4();
                    separator = StringTable.ClauseSeparator();
                    break;
                case global::App.Data4.RecordHelper.OwnershipType2.Personal:
                    procedureText = Microsoft.VisualBasic.Interaction.IIf(-(Items().Debtors[0].UsesAlternateForm ? 1 : 0) == 0, StringTable.ShortFormDefault(), StringTable.ShortFormAlternate()) + StringTable.ShortPersonalProcedureText();
                    actText = StringTable.ProcedureActText4();
                    break;
                case global::App.Data4.RecordHelper.OwnershipType2.PersonalSale:
                    // For sales the trade dates are concatenated into procedureText, so they print
                    // right after the sale wording.
                    procedureText = Microsoft.VisualBasic.Interaction.IIf(-(Items().Debtors[0].UsesAlternateForm ? 1 : 0) == 0, StringTable.ShortFormDefault(), StringTable.ShortFormAlternate()) + StringTable.ShortPersonalSaleProcedureText() + global::DataSync.ProcedureService.DescribeTradeDates(procedure, courtName);
                    actText = StringTable.ProcedureActText4();
                    break;
            }
            text.Append(separator);
            // TypeText is lower-cased and compared exactly against two texts. The
            // non-short-circuit | evaluates both comparisons. A match prints the declined personal
            // name, and anything else prints debtor.Name.
            if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(procedure.TypeText.ToLower(), StringTable.LocalText578(), false) == 0 | Microsoft.VisualBasic.CompilerServices.Operators.CompareString(procedure.TypeText.ToLower(), StringTable.LocalText580(), false) == 0) {
                // The full name is built from the last, first and middle name columns, each
                // defaulting to empty. It is only used to decide whether any name exists.
                string fullName = global::AmaCore.TextUtils.FormatPersonName(global::DataSync.ProcedureService.GetRowValueText(debtor, StringTable.ColumnLastName(), string.Empty), global::DataSync.ProcedureService.GetRowValueText(debtor, StringTable.ColumnFirstName(), string.Empty), global::DataSync.ProcedureService.GetRowValueText(debtor, StringTable.ColumnMiddleName(), string.Empty));
                // A type equal to LocalText580 keeps the name in the nominative. The other
                // matching type, LocalText578, uses the genitive.
                global::OBVEVO.Domain.Declension.Padezh declension = Microsoft.VisualBasic.CompilerServices.Operators.CompareString(procedure.TypeText.ToLower(), StringTable.LocalText580(), false) == 0 ? global::OBVEVO.Domain.Declension.Padezh.Nominative : global::OBVEVO.Domain.Declension.Padezh.Genitive;
                global::OBVEVO.Domain.Declension.DeclensionFIOInfo fioInfo = global::DataAccess.FioDeclensionFormatter.DeclineFioInfo(debtor, null, null);
                // An empty assembled name prints UnknownPlaceholder. Otherwise the declension info
                // from FioDeclensionFormatter is declined into the chosen case.
                text.Append(Microsoft.VisualBasic.CompilerServices.Operators.CompareString(fullName, string.Empty, false) == 0 ? StringTable.UnknownPlaceholder() : global::PersonalPropertyReports.DeclensionExtensions.DeclineFullName(fioInfo, declension));
            }
            else {
                text.Append(debtor.Name);
            }
            text.Append(procedureText);
            text.Append(BuildDateLine(procedure, actText, courtName, false));
            // The manager rows are loaded fresh by OwnerId and the first is used, so at least one
            // row must exist for that owner.
            global::CreditorRegistry.ManagerDataSet.ManagerRow manager = global::DataAccess.DebtorRepository2.LoadManagers(procedure.OwnerId).Managers[0];
            // The short text ends with the manager title, abbreviated name and ParagraphEnd, with
            // no manager address or organization details.
            text.Append(string.Format(StringTable.ManagerTitleFormat(), Microsoft.VisualBasic.Interaction.IIf(manager.Column05, string.Empty, StringTable.LocalText538()))).Append(GetAbbreviatedName(false)).Append(StringTable.ParagraphEnd());
            return text.ToString();
        }
        return null;
    }
}
}
