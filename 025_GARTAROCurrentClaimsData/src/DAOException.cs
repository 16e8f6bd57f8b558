using System;

namespace GARTARO.CurrentClaims.Data
{
	/// <summary>
	/// Исключение, выбрасываемое в случае ошибки при выполнении запроса к базе данных.
	/// </summary>
	public class DAOException : Exception
	{
        /// <summary>
		/// Создает исключение с указанным сообщением.
		/// </summary>
        /// <param name="message">Сообщение об ошибке.</param>
		/// <param name="innerException">Внутреннее исключение.</param>
		public DAOException(string message, Exception innerException) : base(message, innerException)
		{
		}
    }
}
