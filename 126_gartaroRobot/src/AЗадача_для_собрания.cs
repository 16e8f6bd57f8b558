/*
 * Adds a meeting (собрание) to a procedure task, keeping its процедура too.
 */
namespace GARTARO.Robot
{
    public abstract class AЗадача_для_собрания : AЗадача_для_процедуры, IДля_собрания
    {
        public Собрание собрание { get; set; }
    }
}
