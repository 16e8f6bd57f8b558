using System.Collections;

using OBVEVO.Common.CS;
using OBVEVO.Common.CS.BLL;
using OBVEVO.Common.CS.Common;
using GALRIRIX.Economic.Import;
using GALRIRIX.Economic.Subjects.Merger;

namespace GALRIRIX.Economic.Subjects
{
    /// <summary>
    /// Класс, импортирующий объекты <see cref="ISubject"/>
    /// из таких же как и назначение импорта объектов
    /// </summary>
    public class ImporterFromSubjects : ImporterFromEconomicItem
    {
        /// <param name="home">Куда импортируется</param>
        /// <param name="list">Откуда импортируется</param>
        public ImporterFromSubjects(IESHome home, System.Collections.IList list)
            : this(home, list, list.Count)
        {
        }

        /// <summary>
        /// Конструктор импорта из одного экономического хранилища
        /// экономических объектов <seealso cref="IESHome"/>
        /// </summary>
        /// <param name="home">куда импортируется</param>
        /// <param name="home_src">откуда импортируется</param>
        public ImporterFromSubjects(IESHome home, IESHome home_src)
            : this(home, home_src.EconomicItems, home_src.EconomicItems.Count)
        {
        }

        /// <summary>
        /// source should hold ISubject items; count sets the progress total only.
        /// </summary>
        public ImporterFromSubjects(IESHome home, System.Collections.IEnumerable source, int count)
            : base(new SubjectsImporterResolve(home), source, count)
        {
        }

        /// <summary>
        /// Импорт очередного экономического объекта.
        /// </summary>
        /// <param name="item"><seealso cref="IEconomicItem"></seealso></param>
        /// <returns>добавленный в редактируемую базу объект</returns>
        protected override IEconomicItem AddedItem(IEconomicItem item, out ITransaction transaction, out string name)
        {
            // Anything not assignable to ILegalPerson is treated as a natural person; an item of
            // neither kind makes the cast below throw.
            if (typeof(ILegalPerson).IsAssignableFrom(item.Type))
            {
                ILegalPerson lp_src = (ILegalPerson)item;
                transaction = ((OBVEVO.Common.CS.BLL.IHome)ImporterResolve.Home).StartTransaction();
                ILegalPerson res = ((IESHome)ImporterResolve.Home).AddLegalPerson(transaction);
                // Values are copied onto a new item created in the target home, not moved; the
                // source item stays in its own home.
                LegalPersonUtil.CopyFromTo(lp_src, res);
                ImporterResolve.Home.ChangeFields(res);
                // The name is taken from the copy so messages show what was added.
                name = SubjectUtil.NameForList(res);
                return res;
            }
            else
            {
                INaturalPerson np_src = (INaturalPerson)item;
                transaction = ((OBVEVO.Common.CS.BLL.IHome)ImporterResolve.Home).StartTransaction();
                INaturalPerson res = ((IESHome)ImporterResolve.Home).AddNaturalPerson(transaction);
                NaturalPersonUtil.CopyFromTo(np_src, res);
                ImporterResolve.Home.ChangeFields(res);
                name = SubjectUtil.NameForList(res);
                return res;
            }

        }
    }
}
