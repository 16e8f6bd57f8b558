/*
 * A mutable record with backing fields and no logic: a row number, the persons involved, an
 * optional date and amount of the claims, a result text and a flag for several persons.
 */
using System;

namespace OBVEVO.Domain.Procedures
{
    public class SubsidiaryInfo
    {
        /// <summary>
        /// A plain int, so it is 0 until a number is assigned.
        /// </summary>
        int _номер; //п/н
        string _привлечённыеЛица;
        /// <summary>
        /// Nullable, so a row can leave the date and the amount unset instead of storing MinValue
        /// or 0.
        /// </summary>
        DateTime? _датаТребований;
        decimal? _суммаТребований;
        string _результат;
        bool _несколькоПривлекаемыхЛиц;

        public int Номер
        {
            get { return _номер; }
            set { _номер = value; }
        }

        public string ПривлечённыеЛица
        {
            get { return _привлечённыеЛица; }
            set { _привлечённыеЛица = value; }
        }

        public DateTime? ДатаТребований
        {
            get { return _датаТребований; }
            set { _датаТребований = value; }
        }

        public decimal? СуммаТребований
        {
            get { return _суммаТребований; }
            set { _суммаТребований = value; }
        }

        public string Результат
        {
            get { return _результат; }
            set { _результат = value; }
        }

        public bool НесколькоПривлекаемыхЛиц
        {
            get { return _несколькоПривлекаемыхЛиц; }
            set { _несколькоПривлекаемыхЛиц = value; }
        }
    }
}
