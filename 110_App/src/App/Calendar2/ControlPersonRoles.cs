/*
 * Holds the two role values as string constants.
 */
namespace App.Calendar2
{
    /// <summary>
    /// Значения ролей
    /// </summary>
    public class ControlPersonRoles
    {
        public const string Customer = "customer";
        public const string Manager = "manager";
    }
}
