using System;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// Identifies a procedure and holds flags for which of its data may be exported.
    /// </summary>
    public class ProcedureInfo
    {
        string _procType;
        Guid _procedureId;
        string _caseNo;
        /// <summary>
        /// A plain Guid, so when it is not set it holds Guid.Empty rather than null.
        /// </summary>
        Guid _manProcID;
        bool _allowCTB;
        /// <summary>
        /// Each of these export flags is separate and defaults to false.
        /// </summary>
        bool _allowSendRegistryToDatamart;
        bool _allowSendReportToDatamart;
        bool _allowSendKmToDatamart;
        bool _allowSendRttToDatamart;

        /// <summary>
        /// Тип процедуры
        /// </summary>
        public string ProcType
        {
            get { return _procType; }
            set { _procType = value; }
        }

        /// <summary>
        /// Идентификатор процедуры
        /// </summary>
        public Guid ProcedureId
        {
            get { return _procedureId; }
            set { _procedureId = value; }
        }

        /// <summary>
        /// Номер дела о банкротстве
        /// </summary>
        public string CaseNo
        {
            get { return _caseNo; }
            set { _caseNo = value; }
        }

        /// <summary>
        /// Идентификатор справочника - основание процедуры
        /// </summary>
        public Guid ManProcID
        {
            get { return _manProcID; }
            set { _manProcID = value; }
        }

        /// <summary>
        /// Флаг "Доступно Электронное Голосование"
        /// </summary>
        public bool AllowCTB
        {
            get { return _allowCTB; }
            set { _allowCTB = value; }
        }

        /// <summary>
        /// Флаг доступности реестра к передаче в витрину данных
        /// </summary>
        public bool AllowSendRegistryToDatamart
        {
            get { return _allowSendRegistryToDatamart; }
            set { _allowSendRegistryToDatamart = value; }
        }

        /// <summary>
        /// Флаг доступности отчетов к передаче в витрину данных
        /// </summary>
        public bool AllowSendReportToDatamart
        {
            get { return _allowSendReportToDatamart; }
            set { _allowSendReportToDatamart = value; }
        }

        /// <summary>
        /// Флаг доступности собраний кредиторов к передаче в витрину данных
        /// </summary>
        public bool AllowSendKmToDatamart
        {
            get { return _allowSendKmToDatamart; }
            set { _allowSendKmToDatamart = value; }
        }

        /// <summary>
        /// Флаг доступности торгов к передаче в витрину данных
        /// </summary>
        public bool AllowSendRttToDatamart
        {
            get { return _allowSendRttToDatamart; }
            set { _allowSendRttToDatamart = value; }
        }
    }
}
