/*
 * Builds display text about a debtor's representatives from the debtor's own name parts and a JSON
 * list of representative names stored on the debtor row. Every public path first runs Normalize.
 * Normalize trims all names, drops duplicates and any representative whose full name equals the
 * debtor's, and fills missing first or middle names from earlier representatives or from the
 * debtor. A defensive flag then decides the output; if the caller leaves it false, it becomes true
 * when any representative's first or middle name differs from the debtor's. The flag chooses full
 * names or last names only, and one of two title wordings whose singular or plural form follows
 * the representative count.
 */
using System.Collections.Generic;
using System.Linq;
using System.Web.Script.Serialization;
using DataSync;
using PersonalPropertyReports;
using OBVEVO.Domain.Debtor;
using OBVEVO.Domain.Declension;

namespace AppointmentSync
{
    [System.Runtime.InteropServices.ComVisible(true)]
    public class DebtorNameFormatter
    {
        /// <summary>
        /// Returns only the title phrase, without the names; the phrase is empty when no
        /// representatives remain after normalization.
        /// </summary>
        public static string FormatFullName(DebtorTable.DebtorRow debtor)
        {
            DebtorFIO dof = CreateDebtorFio(debtor);

            List<DebtorFIO> fios = LoadRepresentatives(debtor);

            return FormatNames(dof, fios, false);
        }

        public static string FormatNames(DebtorFIO dof, List<DebtorFIO> fios, bool defenciveRemoveMatches = false)
        {
            fios = Normalize(dof, fios, defenciveRemoveMatches);

            if (!defenciveRemoveMatches)
            {
                defenciveRemoveMatches = HasDifferentNames(dof, fios); //все остальные проверяются на отличие с фио должника
            }

            return GetRepresentativeTitle(fios.Count, defenciveRemoveMatches);
        }

        /// <summary>
        /// Picks the title from the count and the flag: 0 gives an empty string, 1 the singular
        /// form and more than 1 the plural form. True selects the claimant-representative wording
        /// and false the creditor-or-manager wording; for example, Count 2 with false gives the
        /// plural creditor phrase.
        /// </summary>
        private static string GetRepresentativeTitle(int Count, bool defenciveRemoveMatches)
        {
            var cres = string.Empty;

            if (Count > 0)
            {
                if (Count > 1)
                {
                    if (defenciveRemoveMatches)
                    {
                        cres = "Представители взыскателя: ";
                    }
                }

                if (Count > 1 && !defenciveRemoveMatches)
                {
                    cres = "Представители кредиторов (или конкурсный и/или арбитражный управляющий): ";
                }

                if (Count == 1)
                {
                    if (defenciveRemoveMatches)
                    {
                        cres = "Представитель взыскателя: ";
                    }
                }

                if (Count == 1 && !defenciveRemoveMatches)
                {
                    cres = "Представитель кредитора (или конкурсный и/или арбитражный управляющий): ";
                }
            }

            return cres;
        }

        public static string FormatDeclined(DebtorTable.DebtorRow debtor, Padezh padezh)
        {
            // Joined names are requested with the flag forced to true, so each item is a full name
            // rather than a last name.
            string tagRes = FormatWithNames(debtor, true);
            //рассчитать падежи для представителе

            string res = string.Empty;
            if (string.IsNullOrEmpty(tagRes) == false)
            {
                // Splitting on commas separates the names that BuildNameList joined with ", ". The
                // leading space each item keeps is passed to Decline and then trimmed from the
                // declined result.
                string[] rows = tagRes.Split(new char[] { ',' });

                // Debtor rows that are not claimants are declined with the defensive option set.
                bool defencive = !debtor.IsClaimant;

                foreach (string item in rows)
                {
                    string val = TitleDeclensionFormatter.Decline(item, padezh, defencive);

                    if (string.IsNullOrEmpty(res) == false)
                    {
                        res = res + ", ";
                    }

                    res = res + val.Trim();
                }
            }

            return res;
        }

        /// <summary>
        /// Returns the normalized representative names joined by commas, as full names or last
        /// names depending on the flag after normalization.
        /// </summary>
        public static string FormatWithNames(DebtorTable.DebtorRow debtor, bool defensive = false)
        {
            DebtorFIO dof = CreateDebtorFio(debtor);

            List<DebtorFIO> rw = LoadRepresentatives(debtor);

            return JoinNames(dof, rw, defensive);
        }

        public static string JoinNames(DebtorFIO debtorFio, List<DebtorFIO> representatives, bool defensive = false)
        {
            representatives = Normalize(debtorFio, representatives, defensive);

            if (!defensive)
            {
                defensive = HasDifferentNames(debtorFio, representatives); //все остальные проверяются на отличие с фио должника
            }

            return BuildNameList(representatives, defensive);
        }

        /// <summary>
        /// With the flag set, each entry contributes its ToString text, otherwise only its
        /// Lastname; an empty list gives an empty string.
        /// </summary>
        private static string BuildNameList(List<DebtorFIO> res, bool defenciveRemoveMatches)
        {
            string name2;
            if (defenciveRemoveMatches)
            {
                string[] names = res.Select(x => x.ToString()).ToArray();
                name2 = string.Join(", ", names);
            }
            else
            {
                string[] names = res.Select(x => x.Lastname).ToArray();
                name2 = string.Join(", ", names);
            }

            return name2;
        }

        public static string FormatWithCount(DebtorTable.DebtorRow debtor, bool defensive = false)
        {
            DebtorFIO dof = CreateDebtorFio(debtor);

            List<DebtorFIO> rw = LoadRepresentatives(debtor);

            string name2 = FormatCountAndNames(dof, rw, defensive);

            return name2;
        }

        /// <summary>
        /// Для создания представителей
        /// </summary>
        public static string FormatCountAndNames(DebtorFIO debtorFio, List<DebtorFIO> representatives, bool defensive = false)
        {
            representatives = Normalize(debtorFio, representatives, defensive);

            if (!defensive)
            {
                defensive = HasDifferentNames(debtorFio, representatives);
            }

            string name2 = BuildNameList(representatives, defensive);
            string tag = GetRepresentativeTitle(representatives.Count, defensive);

            string final_tag;
            // The result is the title, a space and the names, or an empty string when either part
            // is empty. For example, two representatives with differing first names give the
            // plural claimant title followed by both full names.
            if (string.IsNullOrEmpty(tag) == false && string.IsNullOrEmpty(name2) == false)
            {
                final_tag = string.Format("{0} {1}", tag, name2);
            }
            else
            {
                final_tag = string.Empty;
            }

            return final_tag;
        }

        /// <summary>
        /// Null parts are compared as empty strings and last names are ignored; an empty list gives
        /// false. A representative that received both parts from the debtor during normalization
        /// matches the debtor here.
        /// </summary>
        private static bool HasDifferentNames(DebtorFIO debtorFio, List<DebtorFIO> representatives)
        {
            foreach (DebtorFIO fio in representatives)
            {
                if ((debtorFio.Firstname ?? string.Empty) != (fio.Firstname ?? string.Empty) || (debtorFio.Middlename ?? string.Empty) != (fio.Middlename ?? string.Empty))
                {
                    return true;
                }
            }

            return false;
        }

        private static DebtorFIO CreateDebtorFio(DebtorTable.DebtorRow debtor)
        {
            var dof = new DebtorFIO
            {
                Lastname = debtor.LastName,
                Middlename = debtor.MiddleName,
                Firstname = debtor.FirstName
            };

            return dof;
        }

        /// <summary>
        /// Deserializes the Representatives column with JavaScriptSerializer into a list; a null or
        /// empty column gives an empty list.
        /// </summary>
        private static List<DebtorFIO> LoadRepresentatives(DebtorTable.DebtorRow debtor)
        {
            List<DebtorFIO> fios = new List<DebtorFIO>();

            if (debtor.IsRepresentativesNull() == false && string.IsNullOrEmpty(debtor.Representatives) == false)
            {
                var serializer = new JavaScriptSerializer();
                fios = serializer.Deserialize<List<DebtorFIO>>(debtor.Representatives);
            }

            return fios;
        }

        private static List<DebtorFIO> RemoveMatches(DebtorFIO dof, List<DebtorFIO> fios)
        {
            // Distinct relies on DebtorFIO's own equality. The filter then drops entries whose
            // ToString text equals the debtor's, so a representative identical to the debtor is
            // not listed.
            return fios.Distinct().Where(ddt => ddt.ToString() != dof.ToString()).ToList();
        }

        /// <summary>
        /// Данные задолжника в случае,если они не указаны
        /// </summary>
        private static List<DebtorFIO> FillMissingNames(DebtorFIO dof, List<DebtorFIO> fios)
        {
            int count = fios.Count;
            DebtorFIO d;

            for (int i = 0; i <= count - 1; i++)
            {
                d = fios[i];

                // Only entries missing a first or middle name are touched. An entry with a first
                // name but no middle name passes through unchanged, since both copies below are
                // guarded by an empty first name.
                if (string.IsNullOrEmpty(d.Firstname) || string.IsNullOrEmpty(d.Middlename))
                {
                    if (i > 0)
                    {
                        // Walks back from the previous entry and copies first and middle name
                        // together while the first name is still empty, so the nearest earlier
                        // entry with a first name supplies both parts. For example, an entry with
                        // neither name that follows one with first name A and middle name B
                        // becomes A B.
                        for (int j = i - 1; j >= 0; j = j + -1)
                        {
                            if (string.IsNullOrEmpty(d.Firstname))
                            {
                                d.Firstname = fios[j].Firstname;
                                d.Middlename = fios[j].Middlename;
                            }
                        }

                        // If no earlier entry had a first name, the debtor's first and middle
                        // names are used; the first entry always falls back to the debtor
                        // directly.
                        if (string.IsNullOrEmpty(d.Firstname))
                        {
                            d.Firstname = dof.Firstname;
                            d.Middlename = dof.Middlename;
                        }
                    }
                    else if (string.IsNullOrEmpty(d.Firstname))
                    {
                        d.Firstname = dof.Firstname;
                        d.Middlename = dof.Middlename;
                    }
                }
            }

            return fios;
        }

        /// <summary>
        /// Follows the same backward walk as FillMissingNames, but fills first and middle name
        /// independently: each missing part comes from the nearest earlier entry that has it, or
        /// else from the debtor. For example, an entry with first name C and no middle name, after
        /// an entry with middle name B, becomes C B.
        /// </summary>
        private static List<DebtorFIO> FillMissingNamePartsSeparately(DebtorFIO dof, List<DebtorFIO> fios)
        {
            int count = fios.Count;
            DebtorFIO d;

            for (int i = 0; i <= count - 1; i++)
            {
                d = fios[i];

                if (string.IsNullOrEmpty(d.Firstname) || string.IsNullOrEmpty(d.Middlename))
                {
                    if (i > 0)
                    {
                        for (int j = i - 1; j >= 0; j = j + -1)
                        {
                            if (string.IsNullOrEmpty(d.Firstname))
                            {
                                d.Firstname = fios[j].Firstname;
                            }

                            if (string.IsNullOrEmpty(d.Middlename))
                            {
                                d.Middlename = fios[j].Middlename;
                            }
                        }

                        if (string.IsNullOrEmpty(d.Firstname))
                        {
                            d.Firstname = dof.Firstname;
                        }

                        if (string.IsNullOrEmpty(d.Middlename))
                        {
                            d.Middlename = dof.Middlename;
                        }
                    }
                    else
                    {
                        if (string.IsNullOrEmpty(d.Firstname))
                        {
                            d.Firstname = dof.Firstname;
                        }

                        if (string.IsNullOrEmpty(d.Middlename))
                        {
                            d.Middlename = dof.Middlename;
                        }
                    }
                }
            }

            return fios;
        }

        /// <summary>
        /// Trims each non-empty name part of the object; null or empty parts and a null object are
        /// left as they are.
        /// </summary>
        private static void TrimFio(DebtorFIO fio)
        {
            if (fio != null)
            {
                if (string.IsNullOrEmpty(fio.Lastname) == false)
                {
                    fio.Lastname = fio.Lastname.Trim();
                }

                if (string.IsNullOrEmpty(fio.Firstname) == false)
                {
                    fio.Firstname = fio.Firstname.Trim();
                }

                if (string.IsNullOrEmpty(fio.Middlename) == false)
                {
                    fio.Middlename = fio.Middlename.Trim();
                }
            }
        }

        /// <summary>
        /// Trimming comes first so that RemoveMatches compares names without surrounding spaces.
        /// Matches are removed before filling, so an entry that becomes equal to the debtor only
        /// after filling is kept.
        /// </summary>
        private static List<DebtorFIO> Normalize(DebtorFIO debtorFio, List<DebtorFIO> representatives, bool defensive = false)
        {
            TrimFio(debtorFio);
            foreach (DebtorFIO fio in representatives)
            {
                TrimFio(fio);
            }

            if (representatives != null && representatives.Count > 0)
            {
                representatives = RemoveMatches(debtorFio, representatives);
            }

            // Here the flag only picks the filling rule, and it is the caller's value, before
            // HasDifferentNames can change it.
            if (defensive)
            {
                representatives = FillMissingNamePartsSeparately(debtorFio, representatives);
            }
            else
            {
                representatives = FillMissingNames(debtorFio, representatives);
            }

            return representatives;
        }
    }
}
