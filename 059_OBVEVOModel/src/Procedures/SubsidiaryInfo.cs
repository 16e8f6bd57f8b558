/*
 * Plain data holder for one numbered row: persons, an optional date and decimal sum, a text result
 * and a flag.
 */
using System;

namespace OBVEVO.Model.Procedures
{
    public class SubsidiaryInfo
    {
        public int Номер { get; set; }
        public string ПривлечённыеЛица { get; set; }
        public DateTime? ДатаТребований { get; set; }
        public decimal? СуммаТребований { get; set; }
        public string Результат { get; set; }
        public bool НесколькоПривлекаемыхЛиц { get; set; }
    }
}
