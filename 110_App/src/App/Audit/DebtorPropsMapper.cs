/*
 * Copies an edited debtor-properties view model back onto a debtor row and returns that same row.
 * It writes name parts and a composed full name, sex, birth data, identifiers, passport fields,
 * region and street address. A missing date is handled by calling a row method instead of writing
 * a value.
 */
using System;
using OBVEVO.Domain.Debtor.DebtorProps;
using System.Linq;
using DataAccess;
using AmaCore;
using App.Resources;
using Reporting;

namespace App.Audit
{
    using global::DataSync;
    /// <summary>
    /// Provides methods to convert active data row to persisted domain.
    /// </summary>
    public static class DebtorPropsMapper
    {
        public static DebtorTable.DebtorRow MapDebtorProps(this DebtorTable.DebtorRow row, DebtorPropsInfo vm)
        {
            // Only row is checked here; vm is read without a check.
            if (row == null)
            {
                throw new ArgumentNullException(StringTable.cgW());
            }
            row.x = vm.LastName;
            row.w = vm.FirstName;
            row.X = vm.MiddleName;
            // The full name is composed from first, middle and last parts and written to both a
            // and B.
            row.a = TextUtils.FormatPersonName(row.w, row.X, row.x);
            row.B = row.a;
            row.Y = vm.Sex;
            DateTime? bdt = vm.BirthDate;
            if (bdt.HasValue)
            {
                // Only the date part of the birth date is stored.
                row.ab = vm?.BirthDate?.Date ?? default;
            }
            else
            {
                row.bR();
            }
            row.aC = vm.BirthPlace;
            row.C = vm.INN;
            row.y = vm.SNILS;
            row.D = vm.OGRN;
            row.z = vm.Passport.Number;
            row.Z = vm.Passport.Serial;
            row.aB = vm.Passport.GivenBy;
            row.aa = vm.Passport.GivenCode;
            bdt = vm.Passport.GivenDate;
            if (bdt.HasValue)
            {
                row.aA = vm?.Passport?.GivenDate?.Date ?? default;
            }
            else
            {
                row.bO();
            }
            row.I = vm.Address.Subject;
            var regCode = 0;
            if (int.TryParse(vm.Address.RegionCode, out regCode))
            {
                var region = EntryLookup.GetNameByCode(regCode);
                if (!string.IsNullOrEmpty(region))
                {
                    row.ag = regCode;
                    row.I = region;
                }
                else
                {
                    row.CB();
                    row.BE();
                }
            }
            row.i = vm.Address.City;
            row.h = vm.Address.PostIndex;
            // Empty parts are dropped before joining, so a street and house with no building or
            // office give two parts joined by the string-table separator.
            var arrAddr = new string[] { vm.Address.Street, vm.Address.House, vm.Address.Building, vm.Address.Office }
            .Where(x => !string.IsNullOrEmpty(x));
            row.J = string.Join(StringTable.LocalText487(), arrAddr);
            return row;
        }
    }
}
