using System;
using System.Diagnostics;

namespace OBVEVO.CaseBook.Procedures
{
    /// <summary>
    /// Модель процедуры.
    /// </summary>
    public class Procedure
    {
        /// <summary>
        /// Признак - Активная процедура.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _isActive;


        /// <summary>
        /// ФИО управляющего.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _managerName;
        
        
        /// <summary>
        /// ИНН управляющего.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _maanagerInn;


        /// <summary>
        /// ФИО/наименование должника.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _debtorName;
        
        
        ///<summary>
        /// ИНН должника.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _inn;
        
        
        /// <summary>
        /// ОГРН должника.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _ogrn;


        /// <summary>
        /// СНИЛС должника.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _snils;


        /// <summary>
        /// Номер судебного дела.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _caseNumber;


        /// <summary>
        /// Признак - Процедура загружена в базу данных Конторы.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private bool _inAma;

        /// <summary>
        /// Подменный ИНН.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _fakeInn;

        /// <summary>
        /// Подменное наименование должника.
        /// </summary>
        [DebuggerBrowsable(DebuggerBrowsableState.Never)]
        private string _fakeDebtorName;

        /// <summary>
        /// Признак - Активная процедура.
        /// </summary>
        public bool IsActive
        {
            get { return _isActive; }
            set { _isActive = value; }
        }

        /// <summary>
        /// ФИО управляющего.
        /// </summary>
        public string ManagerName
        {
            get { return _managerName; }
            set { _managerName = value; }
        }

        /// <summary>
        /// ИНН управляющего.
        /// </summary>
        public string ManagerInn
        {
            get { return _maanagerInn; }
            set { _maanagerInn = value; }
        }

        /// <summary>
        /// ФИО/наименование должника.
        /// </summary>
        public string DebtorName
        {
            get { return _debtorName; }
            set { _debtorName = value; }
        }

        /// <summary>
        /// ИНН должника.
        /// </summary>
        public string Inn
        {
            get { return _inn; }
            set { _inn = value; }
        }

        /// <summary>
        /// ОГРН должника.
        /// </summary>
        public string Ogrn
        {
            get { return _ogrn; }
            set { _ogrn = value; }
        }

        /// <summary>
        /// СНИЛС должника.
        /// </summary>
        public string Snils
        {
            get { return _snils; }
            set { _snils = value; }
        }

        /// <summary>
        /// Номер судебного дела.
        /// </summary>
        public string CaseNumber
        {
            get { return _caseNumber; }
            set { _caseNumber = value; }
        }

        /// <summary>
        /// Признак - Процедура загружена в базу данных Конторы.
        /// </summary>
        public bool InAma
        {
            get { return _inAma; }
            set { _inAma = value; }
        }

        /// <summary>
        /// Подменный ИНН.
        /// </summary>
        public string FakeInn
        {
            get { return _fakeInn; }
            set { _fakeInn = value; }
        }
        
        /// <summary>
        /// Подменное наименование должника.
        /// </summary>
        public string FakeDebtorName
        {
            get { return _fakeDebtorName; }
            set { _fakeDebtorName = value; }
        }

        /// <summary>
        /// Дата регистрации процедуры.
        /// </summary>
        public DateTime? RegistrationDate
        {
            get; 
            set;
        }

        /// <summary>
        /// Идентификатор типа процедуры.
        /// </summary>
        public Guid? ProcedureTypeId
        {
            get 
            { 
                return _procedureTypeId; 
            }
            set 
            { 
                _procedureTypeId = value;
                // The short type name is recomputed on every set, so ProcedureTypeName is
                // read-only and always matches the current id; null or an unlisted id gives an
                // empty string.
                _procedureTypeName = GetProcedureType(value);
            }
        }

        private Guid? _procedureTypeId = null;

        public string ProcedureTypeName
        {
            get 
            { 
                return _procedureTypeName; 
            }
        }
        
        private string _procedureTypeName = string.Empty;

        /// <summary>
        /// Адрес должника.
        /// </summary>
        public string DebtorAddress
        {
            get;
            set;
        }

        /// <summary>
        /// Арбитраж.
        /// </summary>
        public string CourtName
        {
            get;
            set;
        }

        private string GetProcedureType(Guid? val)
        {
            if (!val.HasValue)
                return string.Empty;
            Guid pType = val.Value;
            // These ids must agree with the values DBCommon.GetGuid returns for the procedure
            // types mapped in ElrolorProcedureLoader, otherwise loaded procedures show no type name.
            if (pType == new Guid("00000005-0000-0000-0000-000000000000"))
            {
                return "Н";
            }
            else if (pType == new Guid("00000006-0000-0000-0000-000000000000"))
            {
                return "КП";
            }
            else if (pType == new Guid("00000007-0000-0000-0000-000000000000"))
            {
                return "ВУ";
            }
            else if (pType == new Guid("00000008-0000-0000-0000-000000000000"))
            {
                return "ОД";
            }
            else if (pType == new Guid("00000009-0000-0000-0000-000000000000"))
            {
                return "РД";
            }
            else if (pType == new Guid("0000000A-0000-0000-0000-000000000000"))
            {
                return "РИ";
            }
            return string.Empty;
        }
    }
}
