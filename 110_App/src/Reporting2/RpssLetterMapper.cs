using System;
using System.Collections.Generic;
using valvinia.mod.rpss;
using OBVEVO.Domain.Mail.RPSS;
using OBVEVO.Domain.PacketRequest;

namespace Reporting2;

/// <summary>
/// Предоставляет методы расширения для типа <see cref="SendLetterRequest"/>.
/// </summary>
internal static class RpssLetterMapper
{
    /// <summary>
    /// Método de extensão da classe SendLetterRequest que retorna a instância correspondente da classe На_отправку.
    /// </summary>
    /// <param name="request">Parâmetros para execução da requisição para envio de uma carta do RPSS.</param>
    /// <returns>Parâmetros para execução da requisição para envio de uma carta do RPSS no formato do serviço.</returns>
    /// <exception cref="ArgumentNullException"></exception>
    internal static На_отправку ToSendRequest(this SendLetterRequest request)
    {
        if (request == null) throw new ArgumentNullException(nameof(request));

        // Null inner data does not throw: each helper turns a missing part into an empty object,
        // and a missing attachment or signature into null.
        return new()
        {
            data = new()
            {
                письмо = ToRequisites(request.Data?.Requisites),
                отправитель = ToSender(request.Data?.From),
                получатель = ToRecipient(request.Data?.To)
            },
            attachment = ToAttachment(request.Attachment),
            signed_attachment = ToAttachment(request.Sign)
        };
    }

    /// <summary>
    /// Método privado de extensão da classe LetterRequisites que retorna a instância correspondente da classe Реквизиты_письма.
    /// </summary>
    /// <param name="request">Dados dos requisitos da carta.</param>
    /// <returns>Dados dos requisitos da carta no formato do serviço.</returns>
    private static Реквизиты_письма ToRequisites(LetterRequisites request)
    {
        // An absent requisites block yields a default object, so ToLetterType is not called and no
        // ArgumentException can come from it.
        if (request == null) return new Реквизиты_письма();

        // Null text fields become empty strings; category, shipment kind and marks code are fixed
        // for every letter sent through this mapper.
        return new()
        {
            наименование_письма = request.Title ?? string.Empty,
            дата_отправки = request.SendDate ?? string.Empty,
            рег_номер_исходящего = request.RegNumber ?? string.Empty,
            тип_письма = ToLetterType(request.RequestType),
            код_разряда = 0,
            тип_отправления = "simple_letter",
            код_отметок = 1024L
        };
    }

    /// <summary>
    /// Método privado de extensão da classe LetterContact que retorna a instância correspondente da classe Отправитель.
    /// </summary>
    /// <param name="request">Dados da pessoa que será a origem da carta.</param>
    /// <returns>Dados da origem da carta no formato do serviço.</returns>
    private static Отправитель ToSender(LetterContact request)
    {
        if (request == null) return new Отправитель();

        return new()
        {
            имя = request.FirstName ?? string.Empty,
            фамилия = request.LastName ?? string.Empty,
            отчество = request.MiddleName ?? string.Empty,
            инн = request.INN ?? string.Empty,
            адрес = request.Address ?? string.Empty
        };
    }

    /// <summary>
    /// Método privado de extensão da classe LetterContact que retorna a instância correspondente da classe Получатель.
    /// </summary>
    /// <param name="request">Dados da pessoa que receberá a carta.</param>
    /// <returns>Dados do destino da carta no formato do serviço.</returns>
    private static Получатель ToRecipient(LetterContact request)
    {
        if (request == null) return new Получатель();

        // Only the person flag, names, INN and address come from the request; the other
        // identifiers are always empty and the country code is fixed at 643.
        return new()
        {
            физ_лицо = request.IsPerson,
            имя = request.FirstName ?? string.Empty,
            фамилия = request.LastName ?? string.Empty,
            отчество = request.MiddleName ?? string.Empty,
            наименование = request.FullName ?? string.Empty,
            инн = request.INN ?? string.Empty,
            адрес = request.Address ?? string.Empty,
            кпп = string.Empty,
            огрн = string.Empty,
            снилс = string.Empty,
            код_страны = 643
        };
    }

    /// <summary>
    /// Método privado de extensão da classe LetterAttachment que retorna a instância correspondente da classe Файл_вложение.
    /// </summary>
    /// <param name="attachment">Dados do anexo.</param>
    /// <returns>Dados do anexo no formato do serviço.</returns>
    private static Файл_вложение ToAttachment(LetterAttachment attachment)
    {
        // Null here means no file is sent, unlike the other helpers which return an empty object.
        if (attachment == null) return null;

        // A null content becomes an empty array, so a named but empty file is still sent.
        return new()
        {
            filename = attachment.FileName ?? string.Empty,
            content = attachment.Content ?? []
        };
    }

    /// <summary>
    /// Método privado de extensão da classe RequestTypeEnum que retorna a instância correspondente da classe Тип_письма.
    /// </summary>
    /// <param name="requestType">Tipo da solicitação.</param>
    /// <returns>Retorna o tipo da carta enviada.</returns>
    /// <exception cref="ArgumentException"></exception>
    internal static Тип_письма ToLetterType(this RequestTypeEnum requestType)
    {
        // Any request type missing from LetterTypes throws, so a new RequestTypeEnum value needs
        // an entry here before it can be sent.
        if (LetterTypes.TryGetValue(requestType, out var letterType)) return letterType;

        throw new ArgumentException($"RequestTypeEnum '{requestType}' inválido!", nameof(requestType));
    }

    /// <summary>
    /// Мapeamento entre o tipo de solicitação e o tipo da carta enviada.
    /// </summary>
    private static readonly Dictionary<RequestTypeEnum, Тип_письма> LetterTypes = new ()
    {
        { RequestTypeEnum.Account, Тип_письма.bankruptcy_to_cr_org },
        { RequestTypeEnum.Transport, Тип_письма.bankruptcy_to_транспорт },
        { RequestTypeEnum.NotificationInFederalRegistrationService, Тип_письма.bankruptcy_to_росреестр },
        { RequestTypeEnum.RealEstate, Тип_письма.bankruptcy_to_росреестр },
        { RequestTypeEnum.Bailiffs, Тип_письма.bankruptcy_to_fssp },
        { RequestTypeEnum.GIMS, Тип_письма.resend_to_проц },
        { RequestTypeEnum.Gostekhnadzor, Тип_письма.bankruptcy_to_гостехнадзор },
        { RequestTypeEnum.Rosimushchestvo, Тип_письма.bankruptcy_to_росимущество },
        { RequestTypeEnum.Debtor, Тип_письма.bankruptcy_to_инд },
        { RequestTypeEnum.EGRN, Тип_письма.bankruptcy_to_егрн },
        { RequestTypeEnum.RegistryOffice, Тип_письма.bankruptcy_to_загс },
        { RequestTypeEnum.BTI, Тип_письма.bankruptcy_to_бти },
        { RequestTypeEnum.Rospatent, Тип_письма.bankruptcy_to_роспатент },
        { RequestTypeEnum.Pawnshop, Тип_письма.bankruptcy_to_ломбард },
        { RequestTypeEnum.EmploymentService, Тип_письма.bankruptcy_to_ugr },
        { RequestTypeEnum.Administration, Тип_письма.bankruptcy_to_administration },
        { RequestTypeEnum.Employer, Тип_письма.bankruptcy_to_employer },
        { RequestTypeEnum.Aviation, Тип_письма.bankruptcy_to_авиа },
        { RequestTypeEnum.BKI, Тип_письма.bankruptcy_to_бки },
        { RequestTypeEnum.NSIS, Тип_письма.bankruptcy_to_нсис },
        { RequestTypeEnum.Regardie, Тип_письма.bankruptcy_to_гос_регардный_фонд },
        { RequestTypeEnum.UVM, Тип_письма.bankruptcy_to_нотексис },
        { RequestTypeEnum.Depositary, Тип_письма.bankruptcy_to_депозитарий },
        { RequestTypeEnum.SecuritiesRegistrar, Тип_письма.bankruptcy_to_регистратор },
        { RequestTypeEnum.CKKI, Тип_письма.bankruptcy_to_цккион },
        { RequestTypeEnum.SFR, Тип_письма.bankruptcy_to_сфр },
        { RequestTypeEnum.EGRN_FULL, Тип_письма.bankruptcy_to_егрн },
        { RequestTypeEnum.Other, Тип_письма.bankruptcy_to_иное }
    };
}
