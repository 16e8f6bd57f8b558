/*
 * Declares the person-type enum, whose XML names are the same Russian words as its members, and
 * the contract for a bank-statement service client. The client holds an auth client and token,
 * orders statements, fetches one by id and acknowledges receipt.
 */
using System;
using System.Runtime.Serialization.Json;
using System.Xml.Serialization;
using valvinia.brilevan.auth;

namespace valvinia.brilevan
{
    public enum Тип_лица
    {
        [XmlEnum("физлицо")] физлицо = 1,
        [XmlEnum("юрлицо")] юрлицо = 2
    };
    public interface IClient
    {
        Action<mod.rmyf.Событие_для_статистического_учёта> регистрация { set; }
        auth.IClient auth_client { get; set; }
        АУ ау { get; set; }
        string access_token { get; set; }
        string access_token_time { get; set; }
        string messageId { get; }
        На_заказ Заказать_выписки(Заказ заказ);
        На_получение Сообщить_об_успешном_получении(string id);
        О_выписке Получить_выписку(string id);
        string ping();
    }
}
