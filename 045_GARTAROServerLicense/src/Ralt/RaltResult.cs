namespace GARTARO.ServerLicense.Ralt
{
    public class RaltResult
    {
        private bool _isSuccess;
        private RaltAPIErrors _errorType;
        private string _message;

        /// <summary>
        /// Успешное выполнение операции
        /// </summary>
        public bool IsSuccess
        {
            get { return _isSuccess; }
            set 
            {
                _isSuccess = value;
                if (value)
                {
                    ErrorType = RaltAPIErrors.Success;
                }
            }
        }

        /// <summary>
        /// Тип ошибки, если операция завершилась ошибкой
        /// </summary>
        public RaltAPIErrors ErrorType
        {
            get { return _errorType; }
            set { _errorType = value; }
        }


        /// <summary>
        /// Текст результата или ошибки
        /// </summary>
        public string Message
        {
            get { return _message; }
            set { _message = value; }
        }
    }
}
