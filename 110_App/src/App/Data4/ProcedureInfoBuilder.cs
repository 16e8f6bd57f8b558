/*
 * Loads one procedure by its Guid and flattens it, together with related contact and kind records,
 * into a ManagerProcedureInfo object. The single static method first reads the procedure row, then
 * maps its kind Guid to a display text, and resolves two contact sets (one keyed by
 * IdentifierValue8, one by IdentifierValue2) into names and address strings. It then reads the
 * kind record for a lower-cased title and builds the result in one object initializer, declining
 * texts through TextUtils and FoundationTextBuilder. No state is kept between calls: every call
 * re-queries the data and returns a fresh object.
 */
#region

using System;
using System.Runtime.InteropServices;
using AmaCore;
using App.Resources;
using CreditorRegistry;
using DataAccess;
using DataSync;
using Microsoft.VisualBasic.CompilerServices;
using OBVEVO.Domain.Declension;
using OBVEVO.Domain.ManagerProcedure;

#endregion

namespace App.Data4
{
    /// <summary>
    ///     Methods for console form
    /// </summary>
    [ComVisible(true)]
    public class ProcedureInfoBuilder
    {
        #region "Инфо о процедуре."

        /// <summary>
        ///     Возвращает инфорамацию о процедуре с заданным Guid.
        /// </summary>
        /// <param name="procedureId"></param>
        /// <returns></returns>
        public static ManagerProcedureInfo GetProcedureInfo(Guid procedureId)
        {
            // Only the first row of the loaded set is used; if the identifier yields no row, the
            // indexer throws before anything is built.
            ManagerProcedureDataSet.ManagerProcedureRow procedure =
                ProcedureService.LoadByIdentifier(procedureId).ManagerProcedure[0];

            // Stays empty when the kind Guid matches none of the branches below, so видПроцедуры
            // and its genitive form are then built from an empty string.
            string procedureType = string.Empty;
            Guid procedureKindId = procedure.ProcedureKindId;

            // Each branch compares the row's kind Guid with the Guid that RecordHelper.GetEnumGuid
            // gives for an OwnershipType2 member; the first four branches map two kinds to one
            // shared text, the last three map a single kind each.
            if (procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Primary) ||
                procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Secondary))
            {
                procedureType = StringTable.LocalText583();
            }
            else if (procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Third) ||
                     procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Fourth))
            {
                procedureType = StringTable.LocalText581();
            }
            else if (procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Fifth) ||
                     procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Sixth))
            {
                procedureType = StringTable.LocalText585();
            }
            else if (procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Seventh) ||
                     procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Eighth))
            {
                procedureType = StringTable.LocalText587();
            }
            else if (procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Ninth))
            {
                procedureType = StringTable.LocalText577();
            }
            else if (procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Tenth))
            {
                procedureType = StringTable.LocalText579();
            }
            else if (procedureKindId == RecordHelper.GetEnumGuid(RecordHelper.OwnershipType2.Eleventh))
            {
                procedureType = StringTable.OtherProcedureText();
            }

            // Passed through unchanged to isIOManager in the result.
            bool isActingManager = procedure.IsActingManager;

            string fullName = string.Empty;
            string address = string.Empty;
            string shortName = string.Empty;

            // The office name and address are filled only when Column38 is not null; otherwise
            // fullName, address and shortName stay empty and the росреестр part of the result
            // carries empty strings.
            if (!procedure.IsColumn38Null())
            {
                // Loaded by IdentifierValue8 with null for the two remaining arguments; only the
                // first contact of the returned set is read below.
                BankContactCollection registryOffice = AddressRepository.LoadByKey(procedure.IdentifierValue8, null, null);

                if (registryOffice.Contacts.Count > 0)
                {
                    fullName = registryOffice.Contacts[0].FullName;

                    string postalCode = string.Empty;
                    string building = string.Empty;
                    string city = string.Empty;
                    string street = string.Empty;

                    // Each address part is taken only when its column is both non-null and
                    // non-empty; otherwise the part stays an empty string for the join below.
                    if (!registryOffice.Contacts[0].IsPostalCodeNull() & !string.IsNullOrEmpty(registryOffice.Contacts[0].PostalCode))
                    {
                        postalCode = registryOffice.Contacts[0].PostalCode;
                    }

                    if (!registryOffice.Contacts[0].IsBuildingNull() & !string.IsNullOrEmpty(registryOffice.Contacts[0].Building))
                    {
                        building = registryOffice.Contacts[0].Building;
                    }

                    if (!registryOffice.Contacts[0].IsCityNull() & !string.IsNullOrEmpty(registryOffice.Contacts[0].City))
                    {
                        city = registryOffice.Contacts[0].City;
                    }

                    if (!registryOffice.Contacts[0].IsStreetNull() & !string.IsNullOrEmpty(registryOffice.Contacts[0].Street))
                    {
                        street = registryOffice.Contacts[0].Street;
                    }

                    // Parts are passed in the order postal code, city, street, building, so the
                    // joined address follows that order whatever the order of the checks above.
                    address = TextUtils.JoinParts(postalCode, city, street, building, TextUtils.JoinMode.Standard);

                    // An empty short name falls back to the full name, so shortName is empty only
                    // when both are empty.
                    if (!string.IsNullOrEmpty(registryOffice.Contacts[0].ShortName))
                    {
                        shortName = registryOffice.Contacts[0].ShortName;
                    }
                    else
                    {
                        shortName = registryOffice.Contacts[0].FullName;
                    }
                }
            }

            // Unlike the office lookup, the court lookup runs unconditionally, keyed by
            // IdentifierValue2; with no contacts returned, the court name and address stay empty.
            BankContactCollection court = AddressRepository.LoadByKey(procedure.IdentifierValue2, null, null);

            string nameOfCourt = string.Empty;
            string courtAddress = string.Empty;

            if (court.Contacts.Count > 0)
            {
                nameOfCourt = court.Contacts[0].FullName;

                // The court address is built from postal code, city, street and building in that
                // order. A part is joined with the LocalText487 separator only when both it and
                // the text built so far are non-empty; otherwise it is simply appended.
                if (!string.IsNullOrEmpty(court.Contacts[0].PostalCode))
                {
                    courtAddress = court.Contacts[0].PostalCode;
                }

                // Example: postal code "101000", empty city, street "Main", building "5" gives
                // "101000", then "101000" again (empty city appended), then
                // "101000"+separator+"Main", then that plus separator+"5". With an empty postal
                // code and city "X", the else branch yields plain "X" with no leading separator.
                if (!string.IsNullOrEmpty(court.Contacts[0].City) & !string.IsNullOrEmpty(courtAddress))
                {
                    courtAddress = string.Concat(courtAddress, StringTable.LocalText487(), court.Contacts[0].City);
                }
                else
                {
                    courtAddress += court.Contacts[0].City;
                }

                if (!string.IsNullOrEmpty(court.Contacts[0].Street) & !string.IsNullOrEmpty(courtAddress))
                {
                    courtAddress = string.Concat(courtAddress, StringTable.LocalText487(), court.Contacts[0].Street);
                }
                else
                {
                    courtAddress += court.Contacts[0].Street;
                }

                if (!string.IsNullOrEmpty(court.Contacts[0].Building) & !string.IsNullOrEmpty(courtAddress))
                {
                    courtAddress = string.Concat(courtAddress, StringTable.LocalText487(), court.Contacts[0].Building);
                }
                else
                {
                    courtAddress += court.Contacts[0].Building;
                }
            }

            string managerTitle = string.Empty;
            // The kind record is looked up by the same ProcedureKindId; its Title, lower-cased
            // with the current culture, becomes managerTitle and is later declined into genitive
            // and ablative forms.
            RecordSet2 procedureKinds = RecordQueries.LoadByIdInTransaction(procedure.ProcedureKindId, null, null);

            if (procedureKinds.Records.Count > 0)
            {
                // Only the first returned record is used; with none, managerTitle and both of its
                // declined forms stay empty.
                managerTitle = procedureKinds.Records[0].Title.ToLower();
            }

            string sessionTime = string.Empty;
            DateTime sessionDate;

            // Session time is set only when the column holds a value whose string form
            // DateTime.TryParse accepts under the current culture; an unparsable value leaves
            // sessionTime empty without throwing.
            if (!Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.SessionStartColumn()]) &&
                DateTime.TryParse(procedure[StringTable.SessionStartColumn()].ToString(), out sessionDate))
            {
                // The same column also feeds датаЗаседания below, which is formatted through
                // GetRowString with DocumentDate rather than through this helper.
                sessionTime = CommonHelpers.FormatDateOrEmpty(sessionDate);
            }

            // Each date field becomes an empty string when its column is DBNull and is otherwise
            // formatted by RecordHelper.GetRowString with ValueFormat.DocumentDate.
            // номерОпределения and the two operative-part dates instead take the raw column value
            // (the latter via Conversions.ToString), so no date formatting is applied to them.
            // датаОкончанияПроцедуры prefers ProcedureEndDateColumn, falls back to
            // TerminationDateColumn, and is empty only when both are DBNull. managerTitles holds
            // fifteen FoundationTextBuilder texts: the same five grammatical cases under three
            // flag combinations (true,true,true), (true,false,true) and (true,false,false).
            ManagerProcedureInfo upInfo = new ManagerProcedureInfo
            {
                номерОпределения =
                    Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.RulingNumberColumn()])
                        ? string.Empty
                        : procedure[StringTable.RulingNumberColumn()],
                датаВведенияПроцедуры =
                    Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.ProcedureStartDateColumn()])
                        ? string.Empty
                        : RecordHelper.GetRowString(procedure, StringTable.ProcedureStartDateColumn(),
                            RecordHelper.ValueFormat.DocumentDate),
                датаЗаседания =
                    Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.SessionStartColumn()])
                        ? string.Empty
                        : RecordHelper.GetRowString(procedure, StringTable.SessionStartColumn(),
                            RecordHelper.ValueFormat.DocumentDate),
                датаПриемаЗаявления =
                    Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.ApplicationDateColumn()])
                        ? string.Empty
                        : RecordHelper.GetRowString(procedure, StringTable.ApplicationDateColumn(),
                            RecordHelper.ValueFormat.DocumentDate),
                датаУтвержденияАУ =
                    Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.ManagerApprovalDateColumn()])
                        ? string.Empty
                        : RecordHelper.GetRowString(procedure, StringTable.ManagerApprovalDateColumn(),
                            RecordHelper.ValueFormat.DocumentDate),
                датаЗакрытияРеестра =
                    Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.RegistryClosingDateColumn()])
                        ? string.Empty
                        : RecordHelper.GetRowString(procedure, StringTable.RegistryClosingDateColumn(),
                            RecordHelper.ValueFormat.DocumentDate),
                датаОкончанияПроцедуры =
                    Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.ProcedureEndDateColumn()])
                        ? Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.TerminationDateColumn()])
                            ? string.Empty
                            : RecordHelper.GetRowString(procedure, StringTable.TerminationDateColumn(),
                                RecordHelper.ValueFormat.DocumentDate)
                        : RecordHelper.GetRowString(procedure, StringTable.ProcedureEndDateColumn(),
                            RecordHelper.ValueFormat.DocumentDate),
                времяЗаседания = sessionTime,
                видПроцедуры = procedureType,
                видПроцедурыРодПадеж = TextUtils.DeclinePhrase(procedureType, Padezh.Genitive),
                наименованиеСуда = nameOfCourt,
                наименованиеСудРодитПадеж = TextUtils.DeclinePhrase(nameOfCourt, Padezh.Genitive),
                наименованиеСудТворПадеж = TextUtils.DeclinePhrase(nameOfCourt, Padezh.Ablative),
                адресСуд = courtAddress,
                managerTitle = managerTitle,
                managerTitles = new ManagerTitles
                {
                    ИменПадежКрат = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, true, true, true),
                    ВинитПадежКрат = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Accusative, true, true, true),
                    ДателПадежКрат = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Dative, true, true, true),
                    РодитПадежКрат = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Genitive, true, true, true),
                    ТворПадежКрат = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Ablative, true, true, true),

                    ИменПадеж = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, true, false, true),
                    ВинитПадеж = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Accusative, true, false, true),
                    ДателПадеж = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Dative, true, false, true),
                    РодитПадеж = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Genitive, true, false, true),
                    ТворПадеж = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Ablative, true, false, true),

                    ИменПадежБезИО = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Nominative, true, false, false),
                    ВинитПадежБезИО = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Accusative, true, false, false),
                    ДателПадежБезИО = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Dative, true, false, false),
                    РодитПадежБезИО = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Genitive, true, false, false),
                    ТворПадежБезИО = FoundationTextBuilder.GetDocumentText(procedure, Padezh.Ablative, true, false, false)
                },
                isIOManager = isActingManager,
                managerTitleRodPad = TextUtils.DeclinePhrase(managerTitle, Padezh.Genitive),
                managerTitleTvorPad = TextUtils.DeclinePhrase(managerTitle, Padezh.Ablative),

                датаРезолютивнойЧасти =
                    Conversions.ToString(Microsoft.VisualBasic.Information.IsDBNull(
                        procedure[StringTable.OperativePartDateColumn()])
                        ? string.Empty
                        : procedure[StringTable.OperativePartDateColumn()]),
                датаРезолютивнойЧастиАУ =
                    Conversions.ToString(Microsoft.VisualBasic.Information.IsDBNull(
                        procedure[StringTable.ManagerOperativePartDateColumn()])
                        ? string.Empty
                        : procedure[StringTable.ManagerOperativePartDateColumn()]),
                типДокументаОснованияОВведенииПроцедуры = FoundationInfoFactory.CreateFoundationInfoFromDocument(procedure),
                типДокументаОснованияУтвержденияАУ = FoundationInfoFactory.CreateFoundationInfoByNumberField(procedure),
                росреестр = new ДанныеОРосреестре
                {
                    FullName = fullName,
                    ShortName = shortName,
                    Address = address
                },
                данныеОСмерти = new ДанныеОСмерти
                {
                    ТипДокументаОПримененииПравил = FoundationInfoFactory.CreateFoundationInfoByAltField(procedure),
                    ДатаОснования = Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.DeathDateColumn()])
                        ? string.Empty
                        : RecordHelper.GetRowString(procedure, StringTable.DeathDateColumn(),
                            RecordHelper.ValueFormat.DocumentDate),
                    ДатаРезолютивнойЧасти =
                        Microsoft.VisualBasic.Information.IsDBNull(procedure[StringTable.DeathOperativePartDateColumn()])
                            ? string.Empty
                            : RecordHelper.GetRowString(procedure, StringTable.DeathOperativePartDateColumn(),
                                RecordHelper.ValueFormat.DocumentDate)
                }
            };

            // A new object is returned on every call; callers receive no shared or cached
            // instance.
            return upInfo;
        }

        #endregion
    }
}
