/*
 * Implicitly numbered zero to two, with Неопределено first at zero.
 */
namespace OBVEVO.Domain.FA
{
    public enum Источник
    {        
        Неопределено,
        Средства_должника,
        Не_средства_должника
    }

}
