/*
 * Three implicit values, zero to two; Неопределено is zero and therefore the default.
 */
namespace OBVEVO.Domain.FA
{
    public enum Восстановить
    {        
        Неопределено,
        Возможно,
        Невозможно
    }

}
