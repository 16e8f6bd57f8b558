/*
 * Pairs a ValidationErrorTypes value with a message. LicenseValidator creates one for each failed
 * check, and both members stay settable after construction.
 */
namespace GARTARO.License
{
    /// <summary>
    /// Ошибка проверки лицензии
    /// </summary>
    public class ValidationError
    {
        private ValidationErrorTypes _errorType;

        /// <summary>
        /// Тип ошибки
        /// </summary>
        public ValidationErrorTypes ErrorType { get { return this._errorType; } set { this._errorType = value; } }

        /// <summary>
        /// Сообщение
        /// </summary>
        public string ErrorMessage { get; set; }

        public ValidationError(ValidationErrorTypes errorType, string errorMessage)
        {
            this.ErrorType = errorType;
            this.ErrorMessage = errorMessage;
        }
    }
}
