/*
 * Plain data holder for an identity document: its id, TypeName, Series, Number and Given, with no
 * validation.
 */
using System;

namespace GARTARO.Data.CS.DebtorWorkers.Models
{
    public class Passport
    {
        public Guid PassportId { get; set; }
        public string TypeName { get; set; }
        public string Series { get; set; }
        public string Number { get; set; }
        public string Given { get; set; }
    }
}
