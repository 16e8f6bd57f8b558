using System;

namespace GARTARO.NameDeclension.Core.Interfaces
{
    /// <summary>
    /// Склонятель строк: названия, тексты и ФИО
    /// </summary>
    public interface IDecliner<T>
    {
        /// <summary>
        /// Склонение текста
        /// </summary>
        /// <param name="text">Текст (ФИО, наименование, название суда)</param>
        /// <param name="shortEn">Сокращённое ФИО (Фамилия И.О.)</param>
        /// <param name="declined">Склонять строку как ФИО человека</param>
        /// <param name="womanIfNull">Человек - женщина</param>
        /// <param name="reverse">Инициалы перед фамилией (И.О. Фамилия)</param>
        T GetDeclension(string text, bool shortEn = false, bool declined = false, bool womanIfNull = false, bool reverse = false);

        /// <summary>
        /// Склонение ФИО, сохранённого в базе
        /// </summary>
        T GetDeclension(Guid declensionId, bool shortEn);
    }

    /// <summary>
    /// Склонятель ФИО человека
    /// </summary>
    public interface IPersonDecliner<T, TPadezh>
    {
        T GetDeclensionByName(string lastname, string firstname, string middlename, bool isWomen);
    }

    /// <summary>
    /// Склонятель ФИО, знающий склонения, сохранённые в базе
    /// </summary>
    public interface IKnowlendgePersonDecliner<T, TPadezh> : IPersonDecliner<T, TPadezh>
    {
        /// <summary>
        /// The declension stored under the id; null when there is none.
        /// </summary>
        T GetDeclensionById(Guid declensionId);
    }
}
