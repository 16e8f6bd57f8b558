/*
 * Manages license records as process-wide static state plus a persisted store. Each method opens
 * its own InfoStore and works on GetProfile() records (SettingsBag items looked up by Summary) or
 * on named GetSummary() entries. It saves after changes and calls Reset in a finally block on
 * every exit. Validator, Transformer and LicenseData must be assigned before the methods that read
 * them, or those calls fail with a NullReferenceException. IsExpired, GetLastCheck, SaveCheckTime
 * and EnsureCheckTime share one stored timestamp entry named by StringTable.aue().
 */
using System;
using System.Collections;
using log4net;
using App.Resources;

using Microsoft.VisualBasic.CompilerServices;


namespace App.Data4
{
    internal class LicenseManager
    {

        /// <summary>
        /// Called first by GetLicenseInfo and as the fallback in LicenseExists; neither caller
        /// checks it for null.
        /// </summary>
        public static LicenseCheckHandler Validator;

        /// <summary>
        /// Applied by GetAllLicenses when transform is true; its return value replaces the whole
        /// list.
        /// </summary>
        public static LicenseListHandler Transformer;

        /// <summary>
        /// Read without null checks by GetExpiryDate, IsWithinLimit, GetLicensedCount and
        /// GetLicenseInfo; only IsLicensed tests it for null.
        /// </summary>
        public static global::DebtorProcedures.ProcedureRecord LicenseData;

        public static string ProductCode;

        public static string Prefix = string.Empty;

        /// <summary>
        /// When false, IsWithinLimit returns true and GetLicensedCount returns 0 without reading
        /// LicenseData.
        /// </summary>
        public static bool Enabled = false;

        public static bool AllowTrial = false;

        public static bool AllowOffline = false;

        public static bool ReadOnly = false;

        private static ILog Log = LogManager.GetLogger(typeof(LicenseManager));

        public static string GetProductName()
        {
            return StringTable.aLY();
        }

        public static PlanDocument CreatePlanDocument(int value)
        {
            return new PlanDocument(value);
        }

        /// <summary>
        /// Returns true as soon as one stored record passes h.A without throwing. Each failure is
        /// swallowed and the next record is tried; an empty profile gives false.
        /// </summary>
        public static bool TryActivate()
        {
            InfoStore store = new InfoStore();
            IEnumerator enumerator = default;
            try
            {
                enumerator = store.GetProfile().GetEnumerator();
                while (enumerator.MoveNext())
                {
                    SettingsBag bag = (SettingsBag)enumerator.Current;
                    try
                    {
                        h.A(bag.Notes, bag, bag.Retries);
                        return true;
                    }
                    catch (Exception ex)
                    {
                        ProjectData.SetProjectError(ex);
                        ProjectData.ClearProjectError();
                    }
                }
            }
            finally
            {
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }
                // Runs after the enumerator is disposed on every path, including the early return
                // of true.
                store.Reset();
            }
            return false;
        }

        public static bool IsLicensed()
        {
            bool result;
            // The non-short-circuit & evaluates both operands; the result is true only when
            // Enabled is set and LicenseData is non-null.
            if (Enabled & LicenseData != null)
            {
                result = true;
            }
            else
            {
                result = false;
            }
            return result;
        }

        public static DateTime GetExpiryDate()
        {
            // DateTime.Parse uses the current culture. A null Notes throws ArgumentNullException,
            // and unparseable text throws FormatException.
            return DateTime.Parse(LicenseData.Notes);
        }

        /// <summary>
        /// EnsureCheckTime must run first so GetLastCheck finds a stored value. With a stored 10:00
        /// and a clock at 10:05, the result is true and 10:05 is saved. With the clock set back to
        /// 09:00, it is false and the stored time stays 10:00.
        /// </summary>
        public static bool IsExpired()
        {
            EnsureCheckTime();
            var flag = DateTime.Compare(DateTime.Now, GetLastCheck()) >= 0;
            if (flag)
            {
                SaveCheckTime();
            }
            return flag;
        }

        public static bool IsWithinLimit()
        {
            bool result;
            if (Enabled)
            {
                // The count comes from DebtorRepository2 and the limit from LicenseData.StageCode.
                // For example, count 5 with limit 3 gives true, and count 2 with limit 3 gives
                // false.
                int count = global::DataAccess.DebtorRepository2.A(null).A.aM;
                int limit = LicenseData.StageCode;
                result = count >= limit;
            }
            else
            {
                result = true;
            }
            return result;
        }

        public static int GetLicensedCount()
        {
            int result;
            if (Enabled)
            {
                result = LicenseData.Year;
            }
            else
            {
                result = 0;
            }
            return result;
        }

        /// <summary>
        /// Builds one LicenseInfo per stored record and sets IsValid by whether h.A accepted it, so
        /// invalid records are listed too rather than skipped.
        /// </summary>
        public static ArrayList GetAllLicenses(bool transform = true)
        {
            var arrayList = new ArrayList();
            InfoStore store = new InfoStore();
            IEnumerator enumerator = default;
            try
            {
                try
                {
                    enumerator = store.GetProfile().GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                        SettingsBag bag = (SettingsBag)enumerator.Current;
                        var flag = false;
                        try
                        {
                            h.A(bag.Notes, bag, bag.Retries);
                            flag = true;
                        }
                        catch (Exception ex2)
                        {
                            ProjectData.SetProjectError(ex2);
                            ProjectData.ClearProjectError();
                        }
                        // Field mapping: Category to Name, Owner to Company, Location to Email,
                        // Summary to Product, EndDate to IssueDate, Priority to UserCount,
                        // ModifiedDate to ExpiryDate, Duration to Level, Description to Token, and
                        // Title to Hash.
                        arrayList.Add(
                            new LicenseInfo(bag.Category, bag.Owner, bag.Location, bag.Summary, bag.EndDate, flag, bag.Priority, bag.ModifiedDate, bag.Duration, bag.Description,
                                bag.Title));
                    }
                }
                finally
                {
                    if (enumerator is IDisposable)
                    {
                        (enumerator as IDisposable).Dispose();
                    }
                }
                if (transform)
                {
                    arrayList = Transformer(arrayList);
                }
                return arrayList;
            }
            finally
            {
                store.Reset();
            }
        }

        /// <summary>
        /// With skipSave the bag is returned unsaved and no duplicate check is made. Otherwise the
        /// bag's Summary must not already label a stored record.
        /// </summary>
        public static SettingsBag Register(string name, string company, string email, string token, bool skipSave = false)
        {
            SettingsBag bag = new SettingsBag();
            bag.Category = name;
            bag.Location = email;
            bag.Owner = company;
            bag.Description = token;
            var result = bag;
            if (!skipSave)
            {
                InfoStore store = new InfoStore();
                try
                {
                    if (store.GetProfile().ContainsLabel(bag.Summary))
                    {
                        // A duplicate aborts with a plain Exception whose message embeds the
                        // Summary, before anything is added or saved.
                        throw new Exception(StringTable.auc() + bag.Summary + StringTable.auD());
                    }
                    store.GetProfile().Add(bag);
                    store.Save();
                    Log.InfoFormat(StringTable.aud(), bag.Category, bag.Location, bag.Owner, bag.Description);
                    return bag;
                }
                finally
                {
                    store.Reset();
                }
            }

            return result;
        }

        public static void RemoveRecord(string key)
        {
            InfoStore store = new InfoStore();
            try
            {
                var list = store.GetProfile();
                list.RemoveItem(list.GetByLabel(key));
                // The log line is written before Save, so it appears even if Save then throws.
                Log.InfoFormat(StringTable.auE(), key);
                store.Save();
            }
            finally
            {
                store.Reset();
            }
        }

        /// <summary>
        /// Looks up a record by the Summary of a bag built from the three values. A found record
        /// gives true without calling Validator, while ItemNotFoundException falls back to
        /// Validator. Other exceptions propagate after Reset.
        /// </summary>
        public static bool LicenseExists(string name, string company, string email)
        {
            InfoStore store = new InfoStore();
            SettingsBag bag;
            bool result;
            try
            {
                bag = new SettingsBag();
                bag.Category = name;
                bag.Location = email;
                bag.Owner = company;
                bag = store.GetProfile().GetByLabel(bag.Summary);
                // A null from GetByLabel gives false without consulting Validator.
                result = (bag != null);
            }
            catch (ItemNotFoundException ex)
            {
                ProjectData.SetProjectError(ex);
                result = Validator(name, company, email);
                ProjectData.ClearProjectError();
            }
            finally
            {
                store.Reset();
            }
            return result;
        }

        /// <summary>
        /// Validator decides the source: when it accepts, the LicenseInfo is built from
        /// LicenseData; otherwise it comes from the stored record. Any exception in the try,
        /// including the ItemNotFoundException thrown there, reaches the catch. The catch repeats
        /// the store lookup once and throws ItemNotFoundException if that fails again.
        /// </summary>
        public static LicenseInfo GetLicenseInfo(string name, string company, string email)
        {
            InfoStore store = new InfoStore();
            var bag = new SettingsBag();
            bag.Category = name;
            bag.Location = email;
            bag.Owner = company;
            LicenseInfo result;
            try
            {
                if (Validator(name, company, email))
                {
                    // Because CompareString treats null as empty, this branch runs only when Notes
                    // is non-empty. Notes then supplies both IssueDate and ExpiryDate, and the
                    // ten-argument constructor leaves Level at 0.
                    if (Operators.CompareString(LicenseData.Notes, null, false) != 0)
                    {
                        var time = DateTime.Parse(LicenseData.Notes);
                        // Product is composed as name, the StringTable.d() separator, email, the
                        // separator again, then company; Hash is ProductCode.
                        return new LicenseInfo(name, company, email, name + StringTable.d() + email + StringTable.d() + company, time, true,
                            LicenseData.Year, time, bag.Description, ProductCode);
                    }

                    // This equals LicenseInfo.NeverExpires, so the result is not time-limited. Its
                    // status comes from the ExpiryDate parsed from Region, with Level taken from
                    // LicenseData.Count.
                    var time2 = new DateTime(2099, 10, 1);
                    var time3 = DateTime.Parse(LicenseData.Region);
                    return new LicenseInfo(name, company, email, name + StringTable.d() + email + StringTable.d() + company, time2, true,
                        LicenseData.Year, time3, LicenseData.Count, bag.Description, ProductCode);
                }

                try
                {
                    bag = store.GetProfile().GetByLabel(bag.Summary);
                }
                catch (ItemNotFoundException ex)
                {
                    ProjectData.SetProjectError(ex);
                    throw new ItemNotFoundException();
                }

                if (bag == null)
                {
                    throw new ItemNotFoundException();
                }

                result = new LicenseInfo(bag.Category, bag.Owner, bag.Location, bag.Summary, bag.EndDate, true, bag.Priority, bag.ModifiedDate,
                    bag.Duration, bag.Description, bag.Title);
            }
            catch (Exception ex3)
            {
                ProjectData.SetProjectError(ex3);
                try
                {
                    bag = store.GetProfile().GetByLabel(bag.Summary);
                }
                catch (ItemNotFoundException ex4)
                {
                    ProjectData.SetProjectError(ex4);
                    throw new ItemNotFoundException();
                }

                if (bag == null)
                {
                    throw new ItemNotFoundException();
                }

                result = new LicenseInfo(bag.Category, bag.Owner, bag.Location, bag.Summary, bag.EndDate, true, bag.Priority, bag.ModifiedDate,
                    bag.Duration, bag.Description, bag.Title);
                ProjectData.ClearProjectError();
            }
            finally
            {
                store.Reset();
            }
            return result;
        }

        /// <summary>
        /// For each stored record, tries every day from 2010 through 2099 (years ascending, months
        /// from 12 down to 1, days ascending). It computes a checksum code for each day and
        /// compares it with the trimmed input. That is 32,872 days, so up to 32,872
        /// ComputeChecksumCode calls per record.
        /// </summary>
        public static string RecoverKey(string code, ref bool recovered)
        {
            IEnumerator enumerator = default;
            InfoStore store = new InfoStore();
            try
            {
                // Set before any lookup so the out value is false on every path that does not
                // recover.
                recovered = false;
                enumerator = store.GetProfile().GetEnumerator();
                while (enumerator.MoveNext())
                {
                    SettingsBag bag = (SettingsBag)enumerator.Current;
                    var year = 10;
                    checked
                    {
                        do
                        {
                            var month = 12;
                            do
                            {
                                var days = DateTime.DaysInMonth(2000 + year, month);
                                var day = 1;
                                while (day <= days)
                                {
                                    var text = CodeFormatter.ComputeChecksumCode(day, bag.Category, bag.Location, bag.Owner, year, month);
                                    if (code.Trim().Equals(text))
                                    {
                                        // On a match, a record with null Notes or an EndDate
                                        // outside 2099 just returns its Summary unchanged. Only a
                                        // 2099 record has ModifiedDate set to the matched date and
                                        // saved, with recovered set to true.
                                        if (bag.Notes == null || bag.EndDate.Year != LicenseInfo.NeverExpires.Year)
                                        {
                                            return bag.Summary;
                                        }

                                        bag.ModifiedDate = new DateTime(2000 + year, month, day);
                                        store.Save();
                                        recovered = true;
                                        return bag.Summary;
                                    }

                                    day++;
                                }

                                month--;
                            } while (month >= 1);

                            year++;
                        } while (year <= 99);
                    }
                }

                // Reached when no record matched any date, including when the store holds no
                // records.
                return string.Empty;
            }
            finally
            {
                if (enumerator is IDisposable)
                {
                    (enumerator as IDisposable).Dispose();
                }

                store.Reset();
            }
        }

        /// <summary>
        /// Walks the chain returned by h.B. For each node whose Key labels a stored record, it
        /// passes the node's Owner to h.A, copies the node's fields onto the record and adds a
        /// LicenseInfo. Save runs once after the loop, so if h.A throws partway, Save is never
        /// reached for any node.
        /// </summary>
        public static LicenseInfo[] LoadLicenses(string data)
        {
            var store = new InfoStore();
            try
            {
                var node = h.B(data);
                checked
                {
                    // The array is sized to the full chain, so nodes with no stored record leave
                    // null entries at the end.
                    var array = new LicenseInfo[node.GetChainLength() - 1 + 1];
                    var num = 0;
                    while (node != null)
                    {
                        var bag = store.GetProfile().GetByLabel(node.Key);
                        if (bag != null)
                        {
                            // Kind maps to the retry value: 5 gives 1, 6 gives 2, any value above
                            // 8 gives 3, and all others, such as 7 or 8, give 0.
                            var retries = 0;
                            if (node.Kind == 5)
                            {
                                retries = 1;
                            }
                            if (node.Kind == 6)
                            {
                                retries = 2;
                            }
                            if (node.Kind > 8)
                            {
                                retries = 3;
                            }
                            // Runs before any field is copied, so a throw leaves this record
                            // untouched.
                            h.A(node.Owner, bag, retries);
                            bag.StartDate = node.StartDate;
                            bag.EndDate = node.EndDate;
                            bag.Notes = node.Owner;
                            bag.Retries = retries;
                            bag.Priority = node.Rank;
                            bag.Duration = node.Flags;
                            bag.ModifiedDate = node.LastSeen;
                            bag.Title = node.Reference;
                            // UserCount comes from node.Rank, the same value just stored as
                            // Priority; IsValid is always true here.
                            array[num] = new LicenseInfo(bag.Category, bag.Owner, bag.Location, bag.Summary, bag.EndDate, true,
                                node.Rank, bag.ModifiedDate, bag.Duration, bag.Description, bag.Title);
                            var info = array[num];
                            // Comment is filled only when the database version check succeeds;
                            // otherwise it keeps its empty default.
                            if (DbConnectionManager.CheckVersion() == DbConnectionManager.ConnectionStatus.Success)
                            {
                                array[num].Comment = global::DataAccess.DebtorRepository2.A(info.Email, info.Company, info.Name, info.Token, info.UserCount > 0)
                                    .a();
                            }

                            num++;
                        }

                        node = node.Next;
                    }

                    store.Save();
                    return array;
                }
            }
            finally
            {
                store.Reset();
            }
        }

        /// <summary>
        /// Sets Token on every record whose Location, Category and Owner all match, not just the
        /// first; the non-short-circuit &amp; evaluates all three comparisons. Save runs even when
        /// nothing matched.
        /// </summary>
        public static void UpdateValue(string email, string name, string company, string token)
        {
            IEnumerator enumerator = default;
            var store = new InfoStore();
            try
            {
                try
                {
                    enumerator = store.GetProfile().GetEnumerator();
                    while (enumerator.MoveNext())
                    {
                        var bag = (SettingsBag)enumerator.Current;
                        if (bag != null && Operators.CompareString(bag.Location, email, false) == 0 &
                            Operators.CompareString(bag.Category, name, false) == 0 &
                            Operators.CompareString(bag.Owner, company, false) == 0)
                        {
                            bag.Description = token;
                        }
                    }
                }
                finally
                {
                    if (enumerator is IDisposable)
                    {
                        (enumerator as IDisposable).Dispose();
                    }
                }

                store.Save();
            }
            finally
            {
                store.Reset();
            }
        }

        /// <summary>
        /// Clears Notes on the record with this label. A null lookup result skips the save, and an
        /// ItemNotFoundException from GetByLabel, which other methods here catch, propagates after
        /// Reset.
        /// </summary>
        public static void ClearValue(string key)
        {
            InfoStore store = new InfoStore();
            try
            {
                var bag = store.GetProfile().GetByLabel(key);
                if (bag != null)
                {
                    bag.Notes = string.Empty;
                    store.Save();
                }
            }
            finally
            {
                store.Reset();
            }
        }

        /// <summary>
        /// A missing entry returns the current time without storing it, so only SaveCheckTime or
        /// EnsureCheckTime create the entry.
        /// </summary>
        public static DateTime GetLastCheck()
        {
            var param_lib_pdal = new InfoStore();
            try
            {
                if (!param_lib_pdal.GetSummary().ContainsName(StringTable.aue()))
                {
                    return DateTime.Now;
                }

                return param_lib_pdal.GetSummary()[StringTable.aue()].b;
            }
            finally
            {
                param_lib_pdal.Reset();
            }
        }

        /// <summary>
        /// Adds the entry with the current time if missing, or else overwrites it, then saves.
        /// IsExpired calls it only when the clock is not behind the stored time.
        /// </summary>
        public static void SaveCheckTime()
        {
            var param_lib_pdal = new InfoStore();
            try
            {
                if (!param_lib_pdal.GetSummary().ContainsName(StringTable.aue()))
                {
                    param_lib_pdal.GetSummary().Add(new L(StringTable.aue(), DateTime.Now));
                }
                else
                {
                    param_lib_pdal.GetSummary()[StringTable.aue()].b = DateTime.Now;
                }

                param_lib_pdal.Save();
            }
            finally
            {
                param_lib_pdal.Reset();
            }
        }

        /// <summary>
        /// Unlike SaveCheckTime, this never overwrites an existing timestamp, so repeated calls
        /// keep the first stored time. Save runs either way.
        /// </summary>
        public static void EnsureCheckTime()
        {
            var true_param_lib_pdal = new InfoStore();
            try
            {
                if (!true_param_lib_pdal.GetSummary().ContainsName(StringTable.aue()))
                {
                    true_param_lib_pdal.GetSummary().Add(new L(StringTable.aue(), DateTime.Now));
                }

                true_param_lib_pdal.Save();
            }
            finally
            {
                true_param_lib_pdal.Reset();
            }
        }

        /// <summary>
        /// Signature for Validator, taking name, company and email in that order.
        /// </summary>
        public delegate bool LicenseCheckHandler(string name, string company, string email);

        public delegate ArrayList LicenseListHandler(ArrayList licenses);
    }
}
