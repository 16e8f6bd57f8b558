namespace OBVEVO.WebForms
{
    /// <summary>
    /// Уровень доступа бухгалтера в АМР-Бухгалтер  1.2 
    /// </summary>
    public interface IUserPermissionChecker
    {
        /// <summary>
        /// Методы доступа, используемые во view
        /// </summary>
        bool IsOperationAvailable(string operation);
    }
}
