using System;

namespace OBVEVO.Domain.Procedures
{
    /// <summary>
    /// Данные о процедуре банкротства в сформированном в случае необходимости списке
    /// </summary>
    public class InternalProcedureInfo : IEquatable<InternalProcedureInfo>
    {
        public Guid ManProcID { get; set; }
        public string Debtor { get; set; }
        public Guid ManagerID { get; set; }
        public string OrderNumber { get; set; }
        public string OrderDate { get; set; }
        public DateTime NextSessionDate { get; set; }
        public int NextSessionTimeHours { get; set; }
        public int NextSessionTimeMinutes { get; set; }
        public DateTime FinishDate { get; set; }
        public Guid ProcedureType { get; set; }
        public string ProcedureTpl { get; set; }
        public DateTime ResolutionDate { get; set; }
        /// <summary>
        /// The name is used as it stands; it is separate from ResolutionDate.
        /// </summary>
        public DateTime ResolutioManagerAssignDatenDate { get; set; }

        /// <summary>
        /// Указывает, была ли выделена процедура в списке
        /// </summary>
        public bool IsSelected { get; set; }

        /// <summary>
        /// Указывает, была ли процедура закрыта управляющим
        /// </summary>
        public bool IsClosed { get; set; }

        /// <summary>
        /// Возвращает данные в виде "Должник, Номер дела"
        /// </summary>
        public string Title => Debtor + ", " + ProcedureTpl;

        #region IEquatable<InternalProcedureInfo> Members

        /// <summary>
        /// Always returns false, even for the same instance, so lookups that use IEquatable never
        /// find a match here.
        /// </summary>
        public bool Equals(InternalProcedureInfo other)
        {
            return false;
        }

        #endregion
    }
}
