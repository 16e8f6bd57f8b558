/*
 * Copies in-memory economic items into a destination home. Each constructor reduces its source to
 * an enumerable plus a count and wraps the destination in an ObjectsImporterResolve. AddedItem
 * matches an item by its Type and starts a transaction on the destination. It then adds an empty
 * record of the matching kind, copies the source fields into it, and returns the record, the
 * still-open transaction and a Russian label for that kind.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using GALRIRIX.Economic.Import;
using System.Windows.Forms;
using GALRIRIX.Economic.Objects.Massa;
using GALRIRIX.Economic.Objects;
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Objects.AccountTransactions;

namespace GALRIRIX.Economic.Objects
{
  public class ImporterFromObjects : ImporterFromEconomicItem
  {
     

    /// <summary>
    /// The list serves as both the source and, through its Count, the item count.
    /// </summary>
    public ImporterFromObjects(IEOHome home, IList list)
      : this(home, list, list.Count)
    { }
    /// <summary>
    /// Uses another home's EconomicItems as the source, so all of them are offered for import into
    /// home.
    /// </summary>
    public ImporterFromObjects(IEOHome home, IEOHome home_src)
      : this(home, home_src.EconomicItems, home_src.EconomicItems.Count)
    { }
    /// <summary>
    /// Every other constructor ends here. The resolver stores the destination home, which AddedItem
    /// reads back through ImporterResolve.Home.
    /// </summary>
    public ImporterFromObjects(IEOHome home, IEnumerable source, int count)
      : base(new ObjectsImporterResolve(home), source, count)
    { }

    /// <summary>
    /// The out values start as null, so an item whose Type matches no branch returns null and opens
    /// no transaction. Each Massa class shown overrides Type with its own type, so a MassaCash
    /// matches only its own branch, never a Massa one.
    /// </summary>
    protected override IEconomicItem AddedItem(IEconomicItem item, out ITransaction transaction, out string name)
    {
      IEconomicItem result = null;
      transaction = null;
      name = null;

      if (item.Type == typeof(Income))
      {
        Income obj = (Income)item;
        // The transaction is passed to AddIncome and handed back open through the out parameter;
        // nothing in this method commits it.
        transaction = ((IHome)ImporterResolve.Home).StartTransaction();
        IAccountTransaction new_item = ((IEOHome)ImporterResolve.Home).AddIncome(transaction);

        obj.CopyTo(new_item);
        result = new_item;
        // name carries a Russian label for the kind of record that was created.
        name = "доход";
      }
      else if (item.Type == typeof(Outcome))
      {
        Outcome obj = (Outcome)item;
        transaction = ((IHome)ImporterResolve.Home).StartTransaction();
        IAccountTransaction new_item = ((IEOHome)ImporterResolve.Home).AddOutcome(transaction);

        obj.CopyTo(new_item);
        result = new_item;
        name = "расход";
      }
      else if (item.Type == typeof(MassaObject))
      {
        MassaObject obj = (MassaObject)item;
        transaction = ((IHome)ImporterResolve.Home).StartTransaction();
        IMassaObject new_item = ((IEOHome)ImporterResolve.Home).AddMassaObject(transaction);

        obj.CopyTo(new_item);
        result = new_item;
        name = "объект км";
      }
      else if (item.Type == typeof(MassaCash))
      {
        MassaCash obj = (MassaCash)item;
        transaction = ((IHome)ImporterResolve.Home).StartTransaction();
        IMassaCash new_item = ((IEOHome)ImporterResolve.Home).AddMassaCash(transaction);

        obj.CopyTo(new_item);
        result = new_item;
        name = "денежные средства";
      }
      else if (item.Type == typeof(MassaNDS))
      {
        MassaNDS obj = (MassaNDS)item;
        transaction = ((IHome)ImporterResolve.Home).StartTransaction();
        IMassaNDS new_item = ((IEOHome)ImporterResolve.Home).AddMassaNDS(transaction);

        obj.CopyTo(new_item);
        result = new_item;
        name = "ндс";
      }
      else if (item.Type == typeof(MassaDeptorsDebt))
      {
        MassaDeptorsDebt obj = (MassaDeptorsDebt)item;
        transaction = ((IHome)ImporterResolve.Home).StartTransaction();
        IMassaDeptorsDebt new_item = ((IEOHome)ImporterResolve.Home).AddMassaDeptorsDebt(transaction);

        obj.CopyTo(new_item);
        result = new_item;
        name = "дебиторская задолженность";
      }
      // Null here means the item's type matched none of the branches.
      return result;
    }
  }

  /// <summary>
  /// Holds the destination home for the importer. AddedItem casts Home to both IHome and IEOHome,
  /// so the object supplied must implement both.
  /// </summary>
  public class ObjectsImporterResolve : IImporterResolve
  {
    IHomeBase m_Home_dest;
    public System.Collections.ArrayList m_Conflicts;

    public IHomeBase Home
    {
      get { return m_Home_dest; }
      set { m_Home_dest = value; }
    }

    public ObjectsImporterResolve(IHomeBase home)
    {
      m_Home_dest = home;
    }
    public void SafeRegisterConflict(DuplicatedEconomicItemException de) { }

    public void SafeUpdateMergeBasedOnNewConflict(ITransaction t, DuplicatedEconomicItemException de, IResolver resolver) { }
  }
}
