/*
 * Wraps the error list from LicenseValidator. Success means the list is null or empty, and the
 * list passed in is stored as is.
 */
using System.Collections.Generic;

namespace GARTARO.License
{
    /// <summary>
    /// Результат проверки лицензии
    /// </summary>
    public class LicenseValidationResult
    {
        private readonly List<ValidationError> _errors;

        public bool IsSuccessful
        {
            get { return this.Errors == null || this.Errors.Count == 0; }
        }

        public List<ValidationError> Errors { get { return this._errors;} }

        internal LicenseValidationResult(List<ValidationError> errors)
        {
            this._errors = errors;
        }
    }

}
