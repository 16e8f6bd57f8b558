/*
 * Holds wire-format counterparts of the internal models in client.cs, with element names matching
 * the remote service. Each class implements ICopyFromTo: CopyTo maps a wire object to the internal
 * type and turns empty error strings into null, and CopyFrom goes the other way and turns null
 * errors into "". Several wire classes map to the same internal type and differ only in root or
 * item element names, which lets the client accept each listed layout.
 */
using System;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.ComponentModel;
namespace valvinia.brilevan.skb
{
    /// <summary>
    /// A single account number, carried in the accNum element.
    /// </summary>
    public class Счёт1: valvinia.format.ICopyFromTo<Счёт>
    {
        [XmlElement(ElementName="accNum")]
        public string Номер;

        public void CopyTo(Счёт to)
        {
            to.Номер=Номер;
        }

        public void CopyFrom(Счёт from)
        {
            Номер=from.Номер;
        }
    }

    public class Заказ_по_должнику1: valvinia.format.ICopyFromTo<Заказ_по_должнику>
    {
        [XmlArray(ElementName="accounts")]
        [XmlArrayItem(ElementName="account")]
        public List<Счёт1> Счета;

        [XmlElement(ElementName = @"dateFrom")]
        public string Дата_начала;

        [XmlElement(ElementName = @"dateTo")]
        public string Дата_конца;

        /// <summary>
        /// Always creates a Период, even when both dates are null.
        /// </summary>
        public void CopyTo(Заказ_по_должнику to)
        {
            to.Период=new Период{
                Дата_начала=Дата_начала, 
                Дата_конца=Дата_конца
            };
            to.Счета = format.CopyTo<Счёт>.From(Счета);
        }

        public void CopyFrom(Заказ_по_должнику from)
        {
            // A missing period gives null dates, which XmlSerializer leaves out of the request.
            if(from.Период==null)
            {
                Дата_начала=null;
                Дата_конца=null;
            }
            else
            {
                Дата_начала=from.Период.Дата_начала;
                Дата_конца=from.Период.Дата_конца;
            }
            Счета=format.CopyFrom<Счёт>.To<Счёт1>(from.Счета);
        }
    }

    /// <summary>
    /// Outgoing order request. Only the debtor list is mapped in either direction.
    /// </summary>
    [XmlRoot(ElementName=@"orderStatementsRequest")]
    public class Заказ1: valvinia.format.ICopyFromTo<Заказ>
    {
        [XmlArray(ElementName="statements")]
        [XmlArrayItem(ElementName=@"statement")]
        public List<Заказ_по_должнику1> По_должникам;
        public void CopyTo(Заказ to)
        {
            to.По_должникам = format.CopyTo<Заказ_по_должнику>.From(По_должникам);
        }

        public void CopyFrom(Заказ from)
        {
            По_должникам= valvinia.format.CopyFrom<Заказ_по_должнику>.To<Заказ_по_должнику1>( from.По_должникам);
        }
    }

    /// <summary>
    /// Order-response account entry whose error arrives in the accountError element.
    /// </summary>
    public class На_заказ_по_счёту1:Счёт1
        ,format.ICopyFromTo<На_заказ_по_счёту>
    {
            [XmlElement(ElementName = @"accountError")]
        public string ошибка;

        public string id;

        public void CopyTo(На_заказ_по_счёту to)
        {
            base.CopyTo(to);
            // Empty or missing error text becomes null here, while CopyFrom writes null back as
            // "". A null error therefore survives a round trip as null.
            to.ошибка = string.IsNullOrEmpty(ошибка)? null : ошибка;
            to.id = id;
        }

        public void CopyFrom(На_заказ_по_счёту from)
        {
            base.CopyFrom(from);
            ошибка=string.IsNullOrEmpty(from.ошибка)?"":from.ошибка;
            id=from.id;
        }
    }

    /// <summary>
    /// Same mapping as На_заказ_по_счёту1, but the error element is named error. Poll and
    /// confirmation responses use this class.
    /// </summary>
    public class На_заказ_по_счёту_в_выписке : Счёт1
        , format.ICopyFromTo<На_заказ_по_счёту>
    {
        ///     /// "error": ошибка из банка или скb по данному счету, если ошибки нет, возвращать null
        [XmlElement(ElementName = @"error")]
        public string ошибка;

        ///     "id": ОБЯЗАТЕЛЬНОЕ (при условии успешного запроса) идентификатор запроса. Требуется для учета в дальнейшем. При ошибке запроса будет пустым 
        public string id;

        public void CopyTo(На_заказ_по_счёту to)
        {
            base.CopyTo(to);
            to.ошибка = string.IsNullOrEmpty(ошибка)? null : ошибка;
            to.id = id;
        }

        public void CopyFrom(На_заказ_по_счёту from)
        {
            base.CopyFrom(from);
            ошибка=string.IsNullOrEmpty(from.ошибка)?"":from.ошибка;
            id=from.id;
        }
    }

    /// <summary>
    /// Wire form of the success flag and explanation, read from the status and error elements.
    /// </summary>
    public class На_вызов_функции1: format.ICopyFromTo<На_вызов_функции>
    {
        ///     "status": true | false,
        [XmlElement(ElementName = @"status")]
        public bool успешно;

        ///     /// "error": null, если статус успешен, возвращать null
        [XmlElement(ElementName = @"error")]
        public string Пояснение;

        public void CopyTo(На_вызов_функции to)
        {
            to.успешно = успешно;
            to.Пояснение = string.IsNullOrEmpty(Пояснение)? null : Пояснение;
        }

        public void CopyFrom(На_вызов_функции from)
        {
            успешно= from.успешно;
            Пояснение=string.IsNullOrEmpty(from.Пояснение)?"":from.Пояснение;
        }
    }

    /// <summary>
    /// Order-response layout with the root OrderStatementsResponse and account items also named
    /// accounts.
    /// </summary>
    [XmlRoot(ElementName=@"OrderStatementsResponse")]
    public class На_заказ1:На_вызов_функции1
        ,format.ICopyFromTo<На_заказ>
    {
        [XmlArray(ElementName="accounts")]
        [XmlArrayItem(ElementName="accounts")]
        public List<На_заказ_по_счёту1> Счета;

        public void CopyTo(На_заказ to)
        {
            base.CopyTo(to);
            to.Счета = valvinia.format.CopyTo<На_заказ_по_счёту>.From(Счета);
        }

        public void CopyFrom(На_заказ from)
        {
            base.CopyFrom(from);
            Счета = valvinia.format.CopyFrom<На_заказ_по_счёту>.To<На_заказ_по_счёту1>(from.Счета);
        }
    }

    /// <summary>
    /// Order-response layout with a lowercase root and account items named account. The rest of the
    /// mapping is identical to На_заказ1.
    /// </summary>
    [XmlRoot(ElementName=@"orderStatementsResponse")]
    public class На_заказ2:На_вызов_функции1
        ,format.ICopyFromTo<На_заказ>
    {
        [XmlArray(ElementName="accounts")]
        [XmlArrayItem(ElementName="account")]
        public List<На_заказ_по_счёту1> Счета;

        public void CopyTo(На_заказ to)
        {
            base.CopyTo(to);
            to.Счета = valvinia.format.CopyTo<На_заказ_по_счёту>.From(Счета);
        }

        public void CopyFrom(На_заказ from)
        {
            base.CopyFrom(from);
            Счета = valvinia.format.CopyFrom<На_заказ_по_счёту>.To<На_заказ_по_счёту1>(from.Счета);
        }
    }


    /// <summary>
    /// Adds the request id on top of the success flag and explanation.
    /// </summary>
    public class Про_выписку1: На_вызов_функции1
        ,format.ICopyFromTo<Про_выписку>
    {
        ///     ОБЯЗАТЕЛЬНОЕ (при условии успешного запроса)	идентификатор запроса. Требуется для учета в дальнейшем. 
        public string id;

        public void CopyTo(Про_выписку to)
        {
            base.CopyTo(to);
            to.id = id;
        }

        public void CopyFrom(Про_выписку from)
        {
            base.CopyFrom(from);
            id=from.id;
        }
    }

    /// <summary>
    /// The poll response has no success flag or id of its own. Both are rebuilt from the nested
    /// account in CopyTo.
    /// </summary>
    [XmlRoot(ElementName = @"OrderStatementsResultResponse")]
    public class О_выписке1: format.ICopyFromTo<О_выписке>
    {
        ///     "status": Статус загрузки выписки: error - выполнить запрос сначала, success - выписка успешно загружена, forming - выписка в процессе формирования, необходимо повторить запрос позднее, denied - отказ в обработке запроса 
        [XmlElement(ElementName = @"status")]
        public string состояние;

        [DefaultValue(null)]
        [XmlElement( ElementName= @"account")]
        public На_заказ_по_счёту_в_выписке Банковский_счёт;

        ///     "statement": Данные выписки формат JSON 
        [XmlElement(ElementName = @"statement")]
        public string Выписка;

        /// <summary>
        /// Error and id come from the nested account, and are null when the response has no account
        /// element. Success is derived only from there being no account error,
        /// not from status.
        /// </summary>
        public void CopyTo(О_выписке to)
        {
            to.состояние=состояние;
            to.Пояснение=Банковский_счёт==null || string.IsNullOrEmpty(Банковский_счёт.ошибка)? null : Банковский_счёт.ошибка;
            to.id=Банковский_счёт==null ? null : Банковский_счёт.id;
            // The account is copied only when it has a number. For example, an account with an
            // error but an empty number leaves Банковский_счёт null while Пояснение still holds
            // the error.
            to.Банковский_счёт= Банковский_счёт==null || string.IsNullOrEmpty(Банковский_счёт.Номер) ? null: format.CopyTo<Счёт>.From(Банковский_счёт);
            to.Выписка=Выписка;
            to.успешно=to.Пояснение==null;
        }

        public void CopyFrom(О_выписке from)
        {
            состояние=from.состояние;
            // Mirrors CopyTo by moving id and the explanation into the nested account element. A
            // null explanation is written as "".
            Банковский_счёт= format.CopyFrom<Счёт>.To<На_заказ_по_счёту_в_выписке>( from.Банковский_счёт);
            Банковский_счёт.id=from.id;
            Банковский_счёт.ошибка=string.IsNullOrEmpty(from.Пояснение)?"":from.Пояснение;
            Выписка=from.Выписка;
        }
    }

    /// <summary>
    /// Receipt-confirmation response. Success comes from the status element, while error and id are
    /// read from the nested account, which CopyTo dereferences without a null check, so the element
    /// must be present.
    /// </summary>
    [XmlRoot(ElementName=@"OrderStatementsAnswerResponse")]
    public class На_получение1: format.ICopyFromTo<На_получение>
    {
        [XmlElement(ElementName = @"status")]
        public bool успешно;

        [XmlElement( ElementName= @"account")]
        public На_заказ_по_счёту_в_выписке Банковский_счёт;

        public void CopyTo(На_получение to)
        {
            to.успешно =успешно;
            to.Пояснение=string.IsNullOrEmpty(Банковский_счёт.ошибка)? null : Банковский_счёт.ошибка;
            to.id=Банковский_счёт.id;
        }

        public void CopyFrom(На_получение from)
        {
            успешно=from.успешно;
            // Always creates the nested account, so id and error have an element to go into even
            // though no account number is set.
            Банковский_счёт=new На_заказ_по_счёту_в_выписке();
            Банковский_счёт.id=from.id;
            Банковский_счёт.ошибка=string.IsNullOrEmpty(from.Пояснение)?"":from.Пояснение;
        }
    }
}
