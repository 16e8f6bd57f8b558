/*
 * Checks a License against the current machine and clock, collecting every failure instead of
 * stopping at the first. Validate runs the blocked flag, then hardware identity, then dates. Each
 * check adds ValidationError entries, with a message from the string table, to one shared list
 * that becomes the LicenseValidationResult. Hardware values come from HardwareInfo at call time,
 * and dates are compared against DateTime.Now.
 */
using LicenseSupport;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace GARTARO.License
{
    /// <summary>
    /// Валидатор лицензии
    /// </summary>
    public class LicenseValidator
    {
        /// <summary>
        /// Проверка лицензии
        /// </summary>
        /// <param name="license">Проверяемая лицензия</param>
        /// <returns></returns>
        public LicenseValidationResult Validate(License license)
        {
            // A fresh list is made per call, so an empty result means every check passed.
            List<ValidationError> errors = new List<ValidationError>();

            if (license.IsBlocked)
            {
                errors.Add(this.CreateError(ValidationErrorTypes.Blocked, StringTables.StringTable.GetString1()));
            }
         
            this.CheckHardware(license, errors);           
            this.CheckDates(license, errors);

            return new LicenseValidationResult(errors);
        }

        /// <summary>
        /// Each identifier must equal the licensed value exactly, case included, and a mismatch in
        /// one still lets the others run. Failures inside HardwareInfo surface as
        /// ApplicationException, not as validation errors.
        /// </summary>
        private void CheckHardware(License license, List<ValidationError> errors)
        {
            // PC name verification
            if (HardwareInfo.GetMachineName() != license.PCName)
            {
                errors.Add(this.CreateError(ValidationErrorTypes.PCNameNotEqual, StringTables.StringTable.GetString2()));
            }

            // Mac address verification
            if (!this.IsMacMatching(license))
            {
                errors.Add(this.CreateError(ValidationErrorTypes.MACNotEqual, StringTables.StringTable.GetString3()));
            }

            // Processor ID verification
            if (HardwareInfo.GetProcessorId() != license.ProcessorId)
            {
                errors.Add(this.CreateError(ValidationErrorTypes.ProcessorIdNotEqual, StringTables.StringTable.GetString4()));
            }
        }

        /// <summary>
        /// The license MAC may list several addresses separated by ';', and one exact match with
        /// any current adapter address is enough. For example, "AABB;CCDD" against current ["CCDD"]
        /// returns true. An empty licensed MAC always fails.
        /// </summary>
        private bool IsMacMatching(License license)
        {
            if (string.IsNullOrEmpty(license.MAC))
            {
                return false;
            }

            var licenseMacs = license.MAC.Split(';');
            var currentMacAdrdess = HardwareInfo.GetMacAddresses().ToList();

            if (licenseMacs != null
                && currentMacAdrdess != null
                && licenseMacs.Any()
                && currentMacAdrdess.Any())
            {
                foreach (var lMac in licenseMacs)
                {
                    var foundedMac = currentMacAdrdess.FirstOrDefault(mac => mac == lMac);
                    if (!string.IsNullOrEmpty(foundedMac))
                    {
                        return true;
                    }
                }
            }

            return false;
        }

        private bool IsDriveMatching(License license, string pcId)
        {
            DriveInfo[] allDrives = System.IO.DriveInfo.GetDrives();

            foreach (DriveInfo d in allDrives)
            {
                if (d.IsReady == true && HardwareInfo.BuildDriveId(pcId, d.Name) == license.UniqueDriveId)
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// The start check compares full timestamps, so a clock earlier than the license start
        /// flags ComputerDateFaked. The end checks compare calendar dates only, so the license
        /// stays active through its whole final day.
        /// </summary>
        private void CheckDates(License license, List<ValidationError> errors)
        {
            // Check the license dates.
            if (DateTime.Now < license.LicenseDateStart) errors.Add(this.CreateError(ValidationErrorTypes.ComputerDateFaked, StringTables.StringTable.GetString5()));
            if (!license.IsLicenseActive()) errors.Add(this.CreateError(ValidationErrorTypes.LicenseExpired, StringTables.StringTable.GetString6()));
            // Trial and subscription are checked only when a date is present, because IsDateActive
            // reports a null date as inactive.
            if (license.TrialFinishDate != null && !license.IsTrialActive())
                errors.Add(this.CreateError(ValidationErrorTypes.TrialExpired, StringTables.StringTable.GetString7()));
            if (license.GartaroSubscriptionFinishDate != null && !license.IsGartaroSubscriptionActive())
                errors.Add(this.CreateError(ValidationErrorTypes.SubscriptionExpired, StringTables.StringTable.GetString8()));
        }

        private ValidationError CreateError(ValidationErrorTypes errorType, string errorMessage)
        {
            return new ValidationError(errorType, errorMessage);
        }
    }
}
