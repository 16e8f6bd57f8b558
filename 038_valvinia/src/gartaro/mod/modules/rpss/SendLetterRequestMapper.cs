/*
 * Converts a SendLetterRequest into the service's На_отправку structure for ordering a letter
 * dispatch, and maps request types to the service's letter types. MapToНаОтправку is the entry
 * point; it hands the requisites, sender, recipient, attachment and signature to private helpers.
 * Each helper replaces null string fields with empty strings. A missing contact or requisites
 * block becomes an empty target object, while a missing attachment stays null. The request type
 * goes through Map, which throws when the dictionary has no entry for it.
 */
using OBVEVO.Domain.Mail.RPSS;
using OBVEVO.Domain.PacketRequest;
using System;
using System.Collections.Generic;

namespace gartaro.mod.modules.rpss
{
    internal static class SendLetterRequestMapper
    {
        /// <summary>
        /// Only a null request throws; a null Data is passed on as null parts and mapped to empty
        /// objects by the helpers.
        /// </summary>
        internal static valvinia.mod.rpss.На_отправку MapToНаОтправку(this SendLetterRequest request)
        {
            if (request == null)
                throw new ArgumentNullException(nameof(request));

            return new valvinia.mod.rpss.На_отправку
            {
                data = new valvinia.mod.rpss.Данные_письма
                {
                    письмо = MapRequisites(request.Data?.Requisites),
                    отправитель = MapContactToОтправитель(request.Data?.From),
                    получатель = MapContactToПолучатель(request.Data?.To)
                },
                attachment = MapAttachment(request.Attachment),
                signed_attachment = MapAttachment(request.Sign)
            };
        }

        /// <summary>
        /// When requisites are null the default object is returned, so the fixed values set below
        /// (код_разряда, тип_отправления, код_отметок) are not applied in that case.
        /// </summary>
        private static valvinia.mod.rpss.Реквизиты_письма MapRequisites(LetterRequisites requisites)
        {
            if (requisites == null)
                return new valvinia.mod.rpss.Реквизиты_письма();

            // тип_письма goes through Map, so an unmapped RequestType makes the whole mapping
            // throw ArgumentException.
            return new valvinia.mod.rpss.Реквизиты_письма
            {
                наименование_письма = requisites.Title ?? string.Empty,
                дата_отправки = requisites.SendDate ?? string.Empty,
                рег_номер_исходящего = requisites.RegNumber ?? string.Empty,
                тип_письма = Map(requisites.RequestType),
                код_разряда = 0,
                тип_отправления = "REGISTERED",
                код_отметок = 1024L
            };
        }

        /// <summary>
        /// The sender carries only name parts, INN and address; IsPerson and FullName of the
        /// contact are not used here.
        /// </summary>
        private static valvinia.mod.rpss.Отправитель MapContactToОтправитель(LetterContact contact)
        {
            if (contact == null)
                return new valvinia.mod.rpss.Отправитель();

            return new valvinia.mod.rpss.Отправитель
            {
                имя = contact.FirstName ?? string.Empty,
                фамилия = contact.LastName ?? string.Empty,
                отчество = contact.MiddleName ?? string.Empty,
                инн = contact.INN ?? string.Empty,
                адрес = contact.Address ?? string.Empty
            };
        }

        /// <summary>
        /// Unlike the sender, the recipient also gets the IsPerson flag and FullName; кпп, огрн and
        /// снилс are always empty and код_страны is always 643.
        /// </summary>
        private static valvinia.mod.rpss.Получатель MapContactToПолучатель(LetterContact contact)
        {
            if (contact == null)
                return new valvinia.mod.rpss.Получатель();

            return new valvinia.mod.rpss.Получатель
            {
                физ_лицо = contact.IsPerson,
                имя = contact.FirstName ?? string.Empty,
                фамилия = contact.LastName ?? string.Empty,
                отчество = contact.MiddleName ?? string.Empty,
                наименование = contact.FullName ?? string.Empty,
                инн = contact.INN ?? string.Empty,
                адрес = contact.Address ?? string.Empty,
                кпп = string.Empty,
                огрн = string.Empty,
                снилс = string.Empty,
                код_страны = 643
            };
        }

        /// <summary>
        /// Returns null rather than an empty object, so an absent attachment or signature stays
        /// absent in the request; a present one with null Content gets an empty byte array.
        /// </summary>
        private static valvinia.mod.rpss.Файл_вложение MapAttachment(LetterAttachment attachment)
        {
            if (attachment == null)
                return null;

            return new valvinia.mod.rpss.Файл_вложение
            {
                filename = attachment.FileName ?? string.Empty,
                content = attachment.Content ?? Array.Empty<byte>()
            };
        }

        /// <summary>
        /// Several request types share one letter type (the real-estate pair goes to Росреестр, the
        /// two funds to СФР, accounts and EGRUL to ФНС), so this mapping cannot be inverted. A request
        /// type with no addressee kind here makes Map throw.
        /// </summary>
        private static readonly Dictionary<RequestTypeEnum, valvinia.mod.rpss.Тип_письма> _mapping = new Dictionary<RequestTypeEnum, valvinia.mod.rpss.Тип_письма>
        {
            { RequestTypeEnum.SecuritiesRegistrar, valvinia.mod.rpss.Тип_письма.регистратор_ценных_бумаг },
            { RequestTypeEnum.Administration, valvinia.mod.rpss.Тип_письма.администрация },
            { RequestTypeEnum.Depositary, valvinia.mod.rpss.Тип_письма.депозитарий },
            { RequestTypeEnum.CKKI, valvinia.mod.rpss.Тип_письма.ЦККИ },
            { RequestTypeEnum.BKI, valvinia.mod.rpss.Тип_письма.БКИ },
            { RequestTypeEnum.UVM, valvinia.mod.rpss.Тип_письма.УВМ },
            { RequestTypeEnum.Pawnshop, valvinia.mod.rpss.Тип_письма.ломбард },
            { RequestTypeEnum.EmploymentService, valvinia.mod.rpss.Тип_письма.Служба_занятости },
            { RequestTypeEnum.NSIS, valvinia.mod.rpss.Тип_письма.АО_НСИС },
            { RequestTypeEnum.Regardie, valvinia.mod.rpss.Тип_письма.Росгвардия },
            { RequestTypeEnum.BTI, valvinia.mod.rpss.Тип_письма.БТИ },
            { RequestTypeEnum.Rospatent, valvinia.mod.rpss.Тип_письма.Роспатент },
            { RequestTypeEnum.Aviation, valvinia.mod.rpss.Тип_письма.Росавиация },
            { RequestTypeEnum.Transport, valvinia.mod.rpss.Тип_письма.ГИБДД },
            { RequestTypeEnum.GIMS, valvinia.mod.rpss.Тип_письма.ГИМС },
            { RequestTypeEnum.Gostekhnadzor, valvinia.mod.rpss.Тип_письма.Гостехнадзор },
            { RequestTypeEnum.RegistryOffice, valvinia.mod.rpss.Тип_письма.ЗАГС },
            { RequestTypeEnum.Account, valvinia.mod.rpss.Тип_письма.ФНС },
            { RequestTypeEnum.EGRUL, valvinia.mod.rpss.Тип_письма.ФНС },
            { RequestTypeEnum.SFR, valvinia.mod.rpss.Тип_письма.СФР },
            { RequestTypeEnum.SocialInsurance, valvinia.mod.rpss.Тип_письма.СФР },
            { RequestTypeEnum.PensionFund, valvinia.mod.rpss.Тип_письма.СФР },
            { RequestTypeEnum.Rosimushchestvo, valvinia.mod.rpss.Тип_письма.Росимущество },
            { RequestTypeEnum.RealEstate, valvinia.mod.rpss.Тип_письма.Росреестр },
            { RequestTypeEnum.NotificationInFederalRegistrationService, valvinia.mod.rpss.Тип_письма.Росреестр },
            { RequestTypeEnum.Bailiffs, valvinia.mod.rpss.Тип_письма.ССП },
            { RequestTypeEnum.Debtor, valvinia.mod.rpss.Тип_письма.должник },
            { RequestTypeEnum.Employer, valvinia.mod.rpss.Тип_письма.работодатель },
            { RequestTypeEnum.EGRN, valvinia.mod.rpss.Тип_письма.ЕГРН },
            { RequestTypeEnum.EGRN_FULL, valvinia.mod.rpss.Тип_письма.ЕГРН }
        };

        internal static valvinia.mod.rpss.Тип_письма Map(this RequestTypeEnum source)
        {
            // Looks the type up in _mapping; for example RequestTypeEnum.EGRUL and
            // RequestTypeEnum.Account both give ФНС.
            if (_mapping.TryGetValue(source, out var result))
                return result;
            // A request type with no entry fails the whole send.
            throw new ArgumentException($"Не найден маппинг для {source}", nameof(source));
        }
    }
}
