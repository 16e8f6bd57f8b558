using System;

using System.Xml.Serialization;
using System.Xml.Schema;

namespace OBVEVO.Domain.FA.PhysBanruptcyDoc
{
    /// <summary>
    /// Представляет собой связь между менеджером и обидиндом, которая однозначно опрелеляет эту связь (процедуру)
    /// Модуль ManProc является связующим звеном процедуры банкроства, однозначно определяющим должника и менеджера, который его обслуживает в рамках данной процедуры
    /// Важным моментом является тот факт, что менеджер при обмене данными (например с системой ЕФРСБ) получает доступ только к тем данным, которые связаны процедурой: идентификатор менеджера + идентификатор должника
    /// </summary>
    public partial class ManProcModel
    {
        /// <summary>
        /// Ссылка на менеджера ManagerModel.Id
        /// </summary>
        private System.Guid _managerId;
        /// <summary>
        /// Идентификатор процедуры. В БД имеет тип uniqueidentifier.  В данной модели представлен в виде System.Guid
        /// </summary>
        private Guid procedureId;
        /// <summary>
        /// Ссылка на идентификатор должника DeptorModel.Id
        /// </summary>
        private System.Guid _deptorid;
        /// <summary>
        /// Тип процедуры банкротства. По умочанию "ГП"
        /// </summary>
        private string procedureType;
        /// <summary>
        /// Дата подачи заявления
        /// </summary>
        private string declarationDate;
        /// <summary>
        /// Номер ФИР принятия заявления
        /// </summary>
        private string verdictDefId;
        /// <summary>
        /// Дата принятия заявления (полного текста документа)
        /// </summary>
        private string verdictDefDate;
        /// <summary>
        /// Номер ФИР решения
        /// </summary>
        private string verdictId;
        /// <summary>
        /// Дата вынесения решения о банкротстве (решения)
        /// </summary>
        private string verdictDate;
        /// <summary>
        /// Заявление заказчик (true) или кредитор (false)
        /// </summary>
        private bool beginFoundation;
        /// <summary>
        /// Назначен КУ (суд)
        /// </summary>
        private bool appointFoundation;
        /// <summary>
        /// Основание для назначения КУ - наименование предложения, от которого исходила инициатива
        /// </summary>
        private string appointFoundationText;
        /// <summary>
        /// Дата начала процедуры
        /// </summary>
        private string procedureStartDate;
        /// <summary>
        /// Дата окончания процедуры
        /// </summary>
        private string procedureFinishDate;
        /// <summary>
        /// Дата назначения на должность
        /// </summary>
        private string assignedManagerDate;
        /// <summary>
        /// Наименование следующей процедуры. Например "Реализация имущества."
        /// </summary>
        private string procedureContinue;
        /// <summary>
        /// Идентификатор ИПК газеты
        /// </summary>
        private Guid _newspaperContactId;
        /// <summary>
        /// Номер выпука газеты
        /// </summary>
        private string newspaperNo;
        /// <summary>
        /// Номер листовки (выпука)
        /// </summary>
        private string posterNo;
        /// <summary>
        /// Дата публикации
        /// </summary>
        private string publicationDate;
        /// <summary>
        /// Дата собрания кредиторов
        /// </summary>
        private string assemblyDate;
        /// <summary>
        /// Дата составления протокола собрания кредиторов
        /// </summary>
        private string assemblyBuilderDate;
        /// <summary>
        /// Дата следующего судебного слушания
        /// </summary>
        private string nextSessionDate;
        /// <summary>
        /// Дата окончания приема заявлений кредиторов
        /// </summary>
        private string registrycloseDate;
        /// <summary>
        /// Идентификатор ИПК Суда
        /// </summary>
        private System.Guid _contactId;
        /// <summary>
        /// Закрыта ли процедура
        /// 0 - закрыта
        /// 1 - открыта
        /// </summary>
        private int closed;
        /// <summary>
        /// Последняя дата реестра
        /// </summary>
        private string lastRegistryDate;
        /// <summary>
        /// Идентификатор экземпляра ИПК организации/физлица для данной процедуры: ContactModel.Contidguid
        /// </summary>
        private string ownerContactId;

        /// <summary>
        /// Идентификатор процедуры. В БД имеет тип uniqueidentifier.  В данной модели представлен в виде System.Guid
        /// </summary>
        private System.Guid _manprocid;
        /// <summary>
        /// Номер договора страхования процедуры
        /// </summary>
        private string ensurenceDopNumber;
        /// <summary>
        /// Наименование страховой компании процедуры
        /// </summary>
        private string ensurenceDopName;
        /// <summary>
        /// Размер вознаграждения КУ
        /// </summary>
        private double _managerfee;
        /// <summary>
        /// Дата определения вознаграждения КУ
        /// </summary>
        private string managerfeeDate;
        /// <summary>
        /// Идентификатор судьи
        /// </summary>
        private string judgeId;
        /// <summary>
        /// Судья (ФИО)
        /// </summary>
        private string judgeName;
        /// <summary>
        /// Идентификатор ИПК заявителя
        /// </summary>
        private Guid _declarantId;
        /// <summary>
        /// Наименование заявителя
        /// </summary>
        private string declarantName;
        /// <summary>
        /// Номер дела в Мегаплан
        /// </summary>
        private string description;
        /// <summary>
        /// Маска Вх. номера писем
        /// </summary>
        private string maskMailIn;
        /// <summary>
        /// Маска Исх. номера писем
        /// </summary>
        private string maskMailOut;

        /// <summary>
        /// Внутреннее поле для синхронизации в системе с ЕФРСБ
        /// </summary>
        private Guid _syncId;
        /// <summary>
        /// Внутреннее поле для синхронизации, не используется
        /// </summary>
        private string _efrsbDate;
        /// <summary>
        /// Внутреннее поле для синхронизации, не используется
        /// </summary>
        private string _efrsbNumber;
        /// <summary>
        ///  JSON-строка запаковки данных о наличии имущества
        /// </summary>
        private string _inventoryData;
        /// <summary>
        ///  JSON-строка запаковки данных о наличии обязательств
        /// </summary>
        private string _estimateData;
        /// <summary>
        ///  JSON-строка запаковки данных об обжалованиях
        /// </summary>
        private string _Appeals;

        /// <summary>
        /// Ссылка на менеджера ManagerModel.Id
        /// </summary>
        public System.Guid ManagerId
        {
            // When unset, every Guid in this model is Guid.Empty rather than null, so "no link"
            // cannot be told apart from an all-zero identifier.
            get
            {
                return _managerId;
            }
            set
            {
                _managerId = value;
            }
        }
        /// <summary>
        /// Идентификатор процедуры. В БД имеет тип uniqueidentifier.  В данной модели представлен в виде System.Guid
        /// </summary>
        public Guid ProcedureId
        {
            get
            {
                return procedureId;
            }
            set
            {
                procedureId = value;
            }
        }
        /// <summary>
        /// Ссылка на идентификатор должника DeptorModel.Id
        /// </summary>
        public System.Guid DeptorId
        {
            get
            {
                return _deptorid;
            }
            set
            {
                _deptorid = value;
            }
        }
        /// <summary>
        /// Тип процедуры банкротства. По умочанию "ГП"
        /// </summary>
        public string ProcedureType
        {
            // The model sets no default, so a new instance holds null here whatever the comment
            // above says.
            get
            {
                return procedureType;
            }
            set
            {
                procedureType = value;
            }
        }
        /// <summary>
        /// Дата подачи заявления
        /// </summary>
        public string DeclarationDate
        {
            // All dates in this model are free strings with no format check or parsing, so
            // comparing or ordering them depends on the text the caller stores.
            get
            {
                return declarationDate;
            }
            set
            {
                declarationDate = value;
            }
        }
        /// <summary>
        /// Номер ФИР принятия заявления
        /// </summary>
        public string VerdictDefId
        {
            get
            {
                return verdictDefId;
            }
            set
            {
                verdictDefId = value;
            }
        }
        /// <summary>
        /// Дата принятия заявления (полного текста документа)
        /// </summary>
        public string VerdictDefDate
        {
            get
            {
                return verdictDefDate;
            }
            set
            {
                verdictDefDate = value;
            }
        }
        /// <summary>
        /// Номер ФИР решения
        /// </summary>
        public string VerdictId
        {
            get
            {
                return verdictId;
            }
            set
            {
                verdictId = value;
            }
        }
        /// <summary>
        /// Дата вынесения решения о банкротстве (решения)
        /// </summary>
        public string VerdictDate
        {
            get
            {
                return verdictDate;
            }
            set
            {
                verdictDate = value;
            }
        }
        /// <summary>
        /// Заявление заказчик (true) или кредитор (false)
        /// </summary>
        public bool BeginFoundation
        {
            // The default is false, so an instance where this was never set reads as the second
            // case described above.
            get
            {
                return beginFoundation;
            }
            set
            {
                beginFoundation = value;
            }
        }
        /// <summary>
        /// Назначен КУ (суд)
        /// </summary>
        public bool AppointFoundation
        {
            get
            {
                return appointFoundation;
            }
            set
            {
                appointFoundation = value;
            }
        }
        /// <summary>
        /// Основание для назначения КУ - наименование предложения, от которого исходила инициатива
        /// </summary>
        public string AppointFoundationText
        {
            get
            {
                return appointFoundationText;
            }
            set
            {
                appointFoundationText = value;
            }
        }
        /// <summary>
        /// Дата начала процедуры
        /// </summary>
        public string ProcedureStartDate
        {
            get
            {
                return procedureStartDate;
            }
            set
            {
                procedureStartDate = value;
            }
        }
        /// <summary>
        /// Дата окончания процедуры
        /// </summary>
        public string ProcedureFinishDate
        {
            get
            {
                return procedureFinishDate;
            }
            set
            {
                procedureFinishDate = value;
            }
        }
        /// <summary>
        /// Дата назначения на должность
        /// </summary>
        public string AssignedManagerDate
        {
            get
            {
                return assignedManagerDate;
            }
            set
            {
                assignedManagerDate = value;
            }
        }
        /// <summary>
        /// Наименование следующей процедуры. Например "Реализация имущества."
        /// </summary>
        public string ProcedureContinue
        {
            get
            {
                return procedureContinue;
            }
            set
            {
                procedureContinue = value;
            }
        }
        /// <summary>
        /// Идентификатор ИПК газеты
        /// </summary>
        public Guid NewspaperContactId
        {
            get
            {
                return _newspaperContactId;
            }
            set
            {
                _newspaperContactId = value;
            }
        }
        /// <summary>
        /// Номер выпука газеты
        /// </summary>
        public string NewspaperNo
        {
            get
            {
                return newspaperNo;
            }
            set
            {
                newspaperNo = value;
            }
        }
        /// <summary>
        /// Номер листовки (выпука)
        /// </summary>
        public string PosterNo
        {
            get
            {
                return posterNo;
            }
            set
            {
                posterNo = value;
            }
        }
        /// <summary>
        /// Дата публикации
        /// </summary>
        public string PublicationDate
        {
            get
            {
                return publicationDate;
            }
            set
            {
                publicationDate = value;
            }
        }
        /// <summary>
        /// Дата собрания кредиторов
        /// </summary>
        public string AssemblyDate
        {
            get
            {
                return assemblyDate;
            }
            set
            {
                assemblyDate = value;
            }
        }
        /// <summary>
        /// Дата составления протокола собрания кредиторов
        /// </summary>
        public string AssemblyBuilderDate
        {
            get
            {
                return assemblyBuilderDate;
            }
            set
            {
                assemblyBuilderDate = value;
            }
        }
        /// <summary>
        /// Дата следующего судебного слушания
        /// </summary>
        public string NextSessionDate
        {
            get
            {
                return nextSessionDate;
            }
            set
            {
                nextSessionDate = value;
            }
        }
        /// <summary>
        /// Дата окончания приема заявлений кредиторов
        /// </summary>
        public string RegistrycloseDate
        {
            get
            {
                return registrycloseDate;
            }
            set
            {
                registrycloseDate = value;
            }
        }
        /// <summary>
        /// Идентификатор ИПК Суда
        /// </summary>
        public System.Guid ContactId
        {
            get
            {
                return _contactId;
            }
            set
            {
                _contactId = value;
            }
        }
        /// <summary>
        /// Закрыта ли процедура
        /// 0 - закрыта
        /// 1 - открыта
        /// </summary>
        public int Closed
        {
            // The value follows the comment above: 0 means closed and 1 means open, the reverse of
            // a usual "closed" flag. The int is not range-checked, so any other number can be
            // stored.
            get
            {
                return closed;
            }
            set
            {
                closed = value;
            }
        }
        /// <summary>
        /// Последняя дата реестра
        /// </summary>
        public string LastRegistryDates
        {
            // The public name is plural while the field is singular, so the name serializers write
            // differs from the field name.
            get
            {
                return lastRegistryDate;
            }
            set
            {
                lastRegistryDate = value;
            }
        }
        /// <summary>
        /// Идентификатор экземпляра ИПК организации/физлица для данной процедуры: ContactModel.Contidguid
        /// </summary>
        public string OwnerContactId
        {
            // Stored as a string, unlike the other contact links, which are Guid.
            get
            {
                return ownerContactId;
            }
            set
            {
                ownerContactId = value;
            }
        }
        /// <summary>
        /// Идентификатор процедуры. В БД имеет тип uniqueidentifier.  В данной модели представлен в виде System.Guid
        /// </summary>
        public System.Guid ManprocId
        {
            // This identifier is separate from ProcedureId. Both are Guids, and nothing here ties
            // their values together.
            get
            {
                return _manprocid;
            }
            set
            {
                _manprocid = value;
            }
        }
        /// <summary>
        /// Номер договора страхования процедуры
        /// </summary>
        public string EnsurenceDopNumber
        {
            get
            {
                return ensurenceDopNumber;
            }
            set
            {
                ensurenceDopNumber = value;
            }
        }
        /// <summary>
        /// Наименование страховой компании процедуры
        /// </summary>
        public string EnsurenceDopName
        {
            get
            {
                return ensurenceDopName;
            }
            set
            {
                ensurenceDopName = value;
            }
        }
        /// <summary>
        /// Размер вознаграждения КУ
        /// </summary>
        public double Managerfee
        {
            // The fee is a double, so it can pick up binary rounding error, for example 0.1 + 0.2
            // gives 0.30000000000000004.
            get
            {
                return _managerfee;
            }
            set
            {
                _managerfee = value;
            }
        }
        /// <summary>
        /// Дата определения вознаграждения КУ
        /// </summary>
        public string ManagerfeeDate
        {
            get
            {
                return managerfeeDate;
            }
            set
            {
                managerfeeDate = value;
            }
        }
        /// <summary>
        /// Идентификатор судьи
        /// </summary>
        public string JudgeId
        {
            get
            {
                return judgeId;
            }
            set
            {
                judgeId = value;
            }
        }
        /// <summary>
        /// Судья (ФИО)
        /// </summary>
        public string JudgeName
        {
            get
            {
                return judgeName;
            }
            set
            {
                judgeName = value;
            }
        }
        /// <summary>
        /// Идентификатор ИПК заявителя
        /// </summary>
        public Guid DeclarantId
        {
            get
            {
                return _declarantId;
            }
            set
            {
                _declarantId = value;
            }
        }
        /// <summary>
        /// Наименование заявителя
        /// </summary>
        public string DeclarantName
        {
            get
            {
                return declarantName;
            }
            set
            {
                declarantName = value;
            }
        }
        /// <summary>
        /// Номер дела в Мегаплан
        /// </summary>
        public string Description
        {
            // The property name differs from what the comment above says the field holds. Code
            // should follow the stored value rather than the name.
            get
            {
                return description;
            }
            set
            {
                description = value;
            }
        }
        /// <summary>
        /// Маска Вх. номера писем
        /// </summary>
        public string MaskMailIn
        {
            get
            {
                return maskMailIn;
            }
            set
            {
                maskMailIn = value;
            }
        }
        /// <summary>
        /// Маска Исх. номера писем
        /// </summary>
        public string MaskMailOut
        {
            get
            {
                return maskMailOut;
            }
            set
            {
                maskMailOut = value;
            }
        }
         /// <summary>
        /// Внутреннее поле для синхронизации в системе с ЕФРСБ
        /// </summary>
        public Guid SyncId
        {
            get
            {
                return _syncId;
            }
            set
            {
                _syncId = value;
            }
        }
        /// <summary>
        /// Внутреннее поле для синхронизации, не используется
        /// </summary>
        public string FedresursDate
        {
            // The public name differs from the field behind it, so a serializer writes
            // FedresursDate, not the field name.
            get
            {
                return _efrsbDate;
            }
            set
            {
                _efrsbDate = value;
            }
        }
        /// <summary>
        /// Внутреннее поле для синхронизации, не используется
        /// </summary>
        public string FedresursNumber
        {
            // Same naming gap as FedresursDate: the property is FedresursNumber while the field is
            // _efrsbNumber.
            get
            {
                return _efrsbNumber;
            }
            set
            {
                _efrsbNumber = value;
            }
        }
        /// <summary>
        /// JSON-строка запаковки данных о наличии имущества
        /// </summary>
        public string InventoryData
        {
            // Holds JSON text that is stored and returned unchanged, without validation. Null and
            // malformed text are both passed through.
            get
            {
                return _inventoryData;
            }
            set
            {
                _inventoryData = value;
            }
        }
        /// <summary>
        /// JSON-строка запаковки данных о наличии обязательств
        /// </summary>
        public string EstimateData
        {
            get
            {
                return _estimateData;
            }
            set
            {
                _estimateData = value;
            }
        }
        /// <summary>
        /// JSON-строка запаковки данных об обжалованиях
        /// </summary>
        public string Appeals
        {
            get
            {
                return _Appeals;
            }
            set
            {
                _Appeals = value;
            }
        }
    }
}
