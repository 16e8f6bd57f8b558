using System;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.PacketRequest;
using DebtorInfo = OBVEVO.Domain.PacketRequest.DebtorInfo;

namespace GARTARO.PacketRequest.Data.DBModel
{
    /// <summary>
    /// The object cached and returned as DebtorInfo; UpdateDebtor edits this same instance in
    /// place.
    /// </summary>
    internal class DebtorInfoDBModel : DebtorInfo
    {

        internal Guid DebtorId { get; set; }
        
        internal Guid DeclensionId { get; set; }
        
        
        /// <summary>
        /// Признак того, что данный должник - физическое лицо
        /// </summary>
        internal bool IsPerson { get; set; }
        
        /// <summary>
        /// Полное наименование должника
        /// </summary>
        internal string FullName { get; set; }
        /// <summary>
        /// Краткое наименование должника
        /// </summary>
        internal string ShortName { get; set; }
        
        /// <summary>
        /// Фамилия (для физ. лица)
        /// </summary>
        internal string LastName { get; set; }
        /// <summary>
        /// Имя (для физ. лица)
        /// </summary>
        internal string FirstName { get; set; }
        /// <summary>
        /// Отчество (для физ. лица)
        /// </summary>
        internal string MiddleName { get; set; }

        /// <summary>
        /// Starts as an empty array rather than null, so code reading it can iterate without a null
        /// check.
        /// </summary>
        internal DebtorFIO[] PrevFIOs { get; set; } = new DebtorFIO[0];

        /// <summary>
        /// Created with every instance, so it is never null unless set so.
        /// </summary>
        internal DebtorPhysicalModel PhysicalModel { get; set; } = new DebtorPhysicalModel();
    }
}
