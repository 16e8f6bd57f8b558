using System;
using System.Collections.Generic;

namespace GARTARO.PacketRequest.Data.Interfaces
{
    /// <summary>Debtors, managers and procedures the requests are made for.</summary>
    public interface IPacketRequestDAO<TDebtor, TManager, TProcedure> : IDebtorDAO<TDebtor>, IManagerDAO<TManager>, IManagerProcedureDAO<TProcedure> { }

    public interface IDebtorDAO<T>
    {
        T GetDebtorById(Guid id);
        void UpdateDebtor(Guid id, T debtor);
    }

    public interface IManagerDAO<T>
    {
        T GetManagerById(Guid id);
        /// <summary>The manager the procedure is assigned to.</summary>
        T GetManagerByManProcId(Guid id);
        void UpdateApiInfo(T manager);
    }

    public interface IManagerProcedureDAO<T>
    {
        T GetManagerProcedureById(Guid id);
        /// <summary>The procedure's mask of outgoing mail numbers.</summary>
        string GetMailOutMask(Guid id);
    }

    /// <summary>The debtor's spouses, as request data or as the family model.</summary>
    public interface ISpouseDAO<T>
    {
        IEnumerable<T> GetDebtorSpouses(Guid debtorId);
        T GetDebtorSpouseById(Guid debtorId, string spouseId);
        void UpdateSpouse(Guid debtorId, T spouse);
    }

    /// <summary>The debtor's children.</summary>
    public interface IRelativePersonDAO<T>
    {
        IEnumerable<T> GetDebtorChildren(Guid debtorId);
    }

    /// <summary>The debtor's main bank account.</summary>
    public interface IDebtorAccountDAO<T>
    {
        T GetMainAccountByDebtorId(Guid debtorId);
    }

    /// <summary>Settings of each kind of request (table PacketRequestSettings).</summary>
    public interface IRequestSettingsDAO<T>
    {
        List<T> GetAll();
        T GetByRequestType(short requestTypeId);
        void CreateOrUpdate(T setting);
    }
}
