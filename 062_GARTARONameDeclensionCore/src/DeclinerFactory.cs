using GARTARO.NameDeclension.Core.Decliner;
using GARTARO.NameDeclension.Core.Decliner.StrDecliner;
using GARTARO.NameDeclension.Core.Interfaces;
using GARTARO.NameDeclension.Data.Interfaces;
using OBVEVO.Domain.Declension;

namespace GARTARO.NameDeclension.Core
{
    /// <summary>
    /// Фабрика для создания объекта склонятелей 
    /// </summary>
    public static class DeclinerFactory
    {
        /// <summary>
        /// Создание склонятеля Персоны с обращением в бд для склонения слов
        /// </summary>
        /// <param name="nameDeclensionDAO">DAO</param>
        /// <returns>Склонятель</returns>
        public static IKnowlendgePersonDecliner<DeclensionFIOInfo, Padezh> CreateForPersonWithDb(INameDeclensionDAO<DeclensionFIOInfo> nameDeclensionDAO)
        {
            // A null DAO gives a decliner built with its parameterless constructor instead of
            // being passed on as null.
            if (nameDeclensionDAO == null)
            {
                return new PersonWithDbDecliner();
            }

            return new PersonWithDbDecliner(nameDeclensionDAO);
        }

        /// <summary>
        /// Создание склонятеля Персоны 
        /// </summary>
        public static IPersonDecliner<DeclensionFIOInfo, Padezh> CreateForPerson()
        {
            // Returns the same class as the database variant, built without a DAO, exposed through
            // the narrower interface.
            return new PersonWithDbDecliner();
        }

        /// <summary>
        /// Создание склонятеля Строки 
        /// </summary>
        /// <param name="nameDeclensionDAO">DAO</param>
        public static IDecliner<Declension<string>> CreateForString(INameDeclensionDAO<DeclensionFIOInfo> nameDeclensionDAO)
        {
            // The DAO is passed through as given, even when it is null.
            return new StrDecliner(nameDeclensionDAO);
        }
    }
}
