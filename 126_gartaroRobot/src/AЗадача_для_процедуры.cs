/*
 * Base for tasks tied to one bankruptcy procedure, carried in процедура.
 */
namespace GARTARO.Robot
{
    public abstract class AЗадача_для_процедуры : Задача, IДля_процедуры
    {
        public Процедура процедура { get; set; }
    }
}
