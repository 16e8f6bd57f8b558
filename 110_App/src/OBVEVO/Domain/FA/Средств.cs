/*
 * Неопределено, Достаточно and Недостаточно take zero, one and two implicitly.
 */
namespace OBVEVO.Domain.FA
{
    public enum Средств
    {        
        Неопределено,
        Достаточно,
        Недостаточно
    }
}
