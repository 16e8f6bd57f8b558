using OBVEVO.Domain.Mail.RPSS;
using OBVEVO.Domain.PacketRequest;
using System;
using System.Collections.Generic;

namespace gartaro.mod.modules.rpss
{
    /// <summary>
    /// Maps the domain SendLetterRequest onto the rpss service request types; nested data that is
    /// missing becomes empty service objects, not nulls.
    /// </summary>
    internal static class SendLetterRequestMapper
    {
        /// <summary>
        /// Throws on a null request, but a null Data only yields empty requisites, sender and
        /// recipient, because every nested access uses ?.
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

        private static valvinia.mod.rpss.Реквизиты_письма MapRequisites(LetterRequisites requisites)
        {
            // A missing requisites block gives a default object whose fixed values below are not
            // set.
            if (requisites == null)
                return new valvinia.mod.rpss.Реквизиты_письма();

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

        private static valvinia.mod.rpss.Получатель MapContactToПолучатель(LetterContact contact)
        {
            // Unlike the sender, the recipient carries a person flag and a full name, so one
            // LetterContact can describe a person or an organisation.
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

        private static valvinia.mod.rpss.Файл_вложение MapAttachment(LetterAttachment attachment)
        {
            // Null means no attachment; an attachment with no content is sent as an empty byte
            // array.
            if (attachment == null)
                return null;

            return new valvinia.mod.rpss.Файл_вложение
            {
                filename = attachment.FileName ?? string.Empty,
                content = attachment.Content ?? Array.Empty<byte>()
            };
        }

        /// <summary>
        /// Several request types share one letter type (two map to ОЗЗ, two to ОРСП), so this
        /// mapping cannot be inverted. Any new RequestTypeEnum value must be added here, or Map
        /// throws.
        /// </summary>
        private static readonly Dictionary<RequestTypeEnum, valvinia.mod.rpss.Тип_письма> _mapping = new Dictionary<RequestTypeEnum, valvinia.mod.rpss.Тип_письма>
        {
            { RequestTypeEnum.cert_solvent, valvinia.mod.rpss.Тип_письма.ЗРВ },
            { RequestTypeEnum.crdr, valvinia.mod.rpss.Тип_письма.ИНН },
            { RequestTypeEnum.zags_death, valvinia.mod.rpss.Тип_письма.ОЗЗ },
            { RequestTypeEnum.paym_tax, valvinia.mod.rpss.Тип_письма.ОЗЗ },
            { RequestTypeEnum.buh, valvinia.mod.rpss.Тип_письма.ОЗН },
            { RequestTypeEnum.zags_excerpt_contract, valvinia.mod.rpss.Тип_письма.ОЗО },
            { RequestTypeEnum.zags_excerpt_family_r, valvinia.mod.rpss.Тип_письма.ОЗП },
            { RequestTypeEnum.verif, valvinia.mod.rpss.Тип_письма.ОПРФ },
            { RequestTypeEnum.tax_debts, valvinia.mod.rpss.Тип_письма.ОРЗФ },
            { RequestTypeEnum.tax_chi, valvinia.mod.rpss.Тип_письма.ОРСП },
            { RequestTypeEnum.term_soc_paim_like_bankruptcy, valvinia.mod.rpss.Тип_письма.ПЗН },
            { RequestTypeEnum.border, valvinia.mod.rpss.Тип_письма.ПГУ },
            { RequestTypeEnum.supporting_documents, valvinia.mod.rpss.Тип_письма.ПР },
            { RequestTypeEnum.inn, valvinia.mod.rpss.Тип_письма.РНИ },
            { RequestTypeEnum.svidetelstvo_ooo, valvinia.mod.rpss.Тип_письма.РОО },
            { RequestTypeEnum.zags_info_no_record, valvinia.mod.rpss.Тип_письма.РЗ },
            { RequestTypeEnum.tax_debts_inn, valvinia.mod.rpss.Тип_письма.РЗФ },
            { RequestTypeEnum.ostanovka_ras_schetov, valvinia.mod.rpss.Тип_письма.РС },
            { RequestTypeEnum.zags_record_death, valvinia.mod.rpss.Тип_письма.РЗаг },
            { RequestTypeEnum.pasport, valvinia.mod.rpss.Тип_письма.РП },
            { RequestTypeEnum.pfr22, valvinia.mod.rpss.Тип_письма.ОПФР },
            { RequestTypeEnum.other_letter, valvinia.mod.rpss.Тип_письма.ППДУ },
            { RequestTypeEnum.zags_excerpt_birth, valvinia.mod.rpss.Тип_письма.ЗАГС },
            { RequestTypeEnum.gibdd, valvinia.mod.rpss.Тип_письма.ГИБДД },
            { RequestTypeEnum.gims, valvinia.mod.rpss.Тип_письма.ГИМС },
            { RequestTypeEnum.rosreestr, valvinia.mod.rpss.Тип_письма.ОРР },
            { RequestTypeEnum.tax_chi_inn, valvinia.mod.rpss.Тип_письма.ОРСП },
            { RequestTypeEnum.unknown, valvinia.mod.rpss.Тип_письма.Прочее }
        };

        internal static valvinia.mod.rpss.Тип_письма Map(this RequestTypeEnum source)
        {
            if (_mapping.TryGetValue(source, out var result))
                return result;
            // A request type with no entry fails the whole send; unknown is mapped explicitly, so
            // this is the only failure path.
            throw new ArgumentException($"Не найден маппинг для {source}", nameof(source));
        }
    }
}
