using System;

// Data the host hands the evrono module (serializable: they cross the module's AppDomain).
namespace valvinia.mod.evrono
{
    [Serializable]
    public class EVRONOManager
    {
        public string тип { get; set; }
        public string ИНН { get; set; }
        public string СНИЛС { get; set; }
        public string наименование { get; set; }
        public string фамилия { get; set; }
        public string имя { get; set; }
        public string отчество { get; set; }
        public Sro sro { get; set; }
    }

    [Serializable]
    public class Sro
    {
        public string RegNum { get; set; }
        public string Name { get; set; }
        public string INN { get; set; }
        public string OGRN { get; set; }
        public string Address { get; set; }
    }

    [Serializable]
    public class EVRONODebtor
    {
        public string наименование { get; set; }
        public string INN { get; set; }
        public string OGRN { get; set; }
        public string SNILS { get; set; }
        public DebtorPassport паспорт { get; set; }
        public string дата_рождения { get; set; }
        public string место_рождения { get; set; }
        public string адрес_регистрации { get; set; }
        public string наименование_суда { get; set; }
        public string дата_решения { get; set; }
        public string дата_заявления { get; set; }
        public string основание_введения { get; set; }
        public string номер_дела { get; set; }
        public string номер_сообщения_в_ефрсб { get; set; }
        public int BankruptId { get; set; }
    }

    [Serializable]
    public class DebtorPassport
    {
        public string серия { get; set; }
        public string номер { get; set; }
        public string дата { get; set; }
        public string выдан { get; set; }
        public string код { get; set; }
    }

    /// <summary>A bank the practitioner can send a request to (a receiver of the page's list).</summary>
    [Serializable]
    public class EVRONOBank
    {
        public string ИНН { get; set; }
        public string наименование { get; set; }
        public string наименование_краткое { get; set; }
        public bool тест { get; set; }
    }
}
