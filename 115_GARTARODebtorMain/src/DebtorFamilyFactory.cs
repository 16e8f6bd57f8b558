using GARTARO.Debtor.Main.DebtorFamily.Controller;
using GARTARO.Debtor.Main.DebtorFamily.Forms;
using GARTARO.Debtor.Main.DebtorFamily.Helpers;
using GARTARO.Debtor.Seed.Interfaces;
using OBVEVO.Domain.DebtorFamily.Dependent;

namespace GARTARO.Debtor.Main
{
    /// <summary>
    /// Фабрика для класса DebtorFamily
    /// </summary>
    public static class DebtorFamilyFactory
    {
        /// <summary>
        /// Получить экземпляр класса с интерфейсом IRelativePropsController для работы с записами о родственниках, иждивенцах, и наследниках
        /// </summary>
        /// <param name="bridge"></param>
        /// <returns></returns>
        public static IRelativePropsController GetRelativePropsController(IRelativePropsBridge bridge)
        {
            // The second argument is passed as null here; this factory supplies no value for it.
            return new RelativePropsController(bridge, null);
        }

        public static IRelativePropsExternal GetRelativePropsExternal(IRelativePropsController controller, Seed.Model.RelativePersonModel model)
        {
            // Wraps the given controller and a single relative record for use by external callers.
            return new RelativePropsExternal(controller, model);
        }

        /// <summary>
        /// Получить адаптер для преобразования данных иждивенца
        /// </summary>
        /// <returns></returns>
        public static IRelativePersonAdapter<Dependent> GetDependentAdapter()
        {
            // The dependent adapter is a RelativePersonAdapter, which copies fields between
            // RelativePersonModel and Dependent and shares reference-typed parts.
            return new RelativePersonAdapter();
        }
    }
}
