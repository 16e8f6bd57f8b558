/*
 * Base for procedure tasks built around an outgoing-document template, held in шаблон_исходящего.
 */
using static GARTARO.Robot.Исходящее;

namespace GARTARO.Robot
{
    public abstract class AЗадача_по_шаблону_исходящего : AЗадача_для_процедуры, IПо_шаблону_исходящего
    {
        public Шаблон шаблон_исходящего { get; set; }
    }
}
