/*
 * Declares the home that account and estate imports add items to. Each Add method takes an
 * ITransaction and returns a new item of one of the interfaces in IObject.cs.
 */
using OBVEVO.Common.CS.BLL;
using GALRIRIX.Economic.Import;

namespace GALRIRIX.Economic.Objects
{
    public interface IEOHome : IHome, IHomeBase, ICustomFields, ICustomFieldsManipulation
    {
        Objects.IAccountTransaction AddIncome(ITransaction t);
        Objects.IAccountTransaction AddOutcome(ITransaction t);

        Objects.IMassaObject AddMassaObject(ITransaction t);
        Objects.IMassaCash AddMassaCash(ITransaction t);
        Objects.IMassaNDS AddMassaNDS(ITransaction t);
        Objects.IMassaDeptorsDebt AddMassaDeptorsDebt(ITransaction t);
    }
}
