/*
 * Creates task objects by reflection from a task type. It fills the fields every task needs: a new
 * id, the procedure's id, the due date, the task kind, and main and secondary type names taken
 * from the type's full name. It then binds the task to the procedure through IДля_процедуры. Any
 * failure in these steps is rethrown as one exception naming the type, with the cause kept inside.
 * The second overload runs the first and then a caller callback.
 */
using GARTARO.Robot.task.Публикация_в_коммерсанте.О_введении_процедуры;
using GARTARO.Robot.task.Собрание_кредиторов;
using System;
using System.Reflection;

namespace GARTARO.Robot.task
{
    public class Постановщик : IПостановщик
    {
        public IЗадача сформулировать(Type type, string taskType, DateTime date, Процедура proc)
        {
            try
            {
                // Only a public parameterless constructor is looked up. Without one, ci is null
                // and Invoke throws, which ends in the wrapped exception below.
                ConstructorInfo ci = type.GetConstructor(new Type[0]);
                IЗадача task = (IЗадача)ci.Invoke(new object[0]);
                // A new Guid on each call, so creating the same type twice gives two tasks with
                // distinct ids.
                task.ЗадачаID = Guid.NewGuid().ToString();
                task.ПроцедураID = proc.ID;
                task.К_сроку = date;
                task.ТипЗадачи = taskType;
                task.Тип = new ТипЗадачи();
                // For GARTARO.Robot.task.Публикация_в_коммерсанте.О_введении_процедуры.Заказать
                // this is «Заказать», while Основной becomes «Публикация_в_коммерсанте», so the
                // middle segment is kept in neither.
                task.Тип.Второстепенный = type.Name;
                // The fourth dot-separated segment of the full name is taken as the main type. For
                // GARTARO.Robot.task.Собрание_кредиторов.Назначить that is "Собрание_кредиторов".
                // A name with fewer than four segments throws here.
                task.Тип.Основной = type.FullName.Split('.')[3];
                // A type that does not implement IДля_процедуры gives null here, and the next
                // assignment throws, so only such types can be created.
                IДля_процедуры d_p = (task as IДля_процедуры);
                d_p.процедура = proc;

                return task;

            }
            catch (Exception x)
            {
                throw new Exception($"Не могу создать задачу \"{type.FullName}\"", x);
            }
        }

        public IЗадача сформулировать(Type type, string taskType, DateTime date, Action<IЗадача> настроить_дополнительно, Процедура proc)
        {

            IЗадача сформулированная = сформулировать(type, taskType, date, proc);
            // Runs after процедура and the base fields are set, so the callback can read them;
            // exceptions it raises are not wrapped with the type name.
            настроить_дополнительно(сформулированная);

            return сформулированная;

        }
    }
}
