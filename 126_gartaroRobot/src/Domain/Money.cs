namespace GARTARO.Robot.Денежные_срества
{
    /// <summary>
    /// The accounting groups money is kept in. The zero member stands for "the group's own" where a
    /// method takes a group argument.
    /// </summary>
    public enum ТипУчетнойГруппы
    {
        средстваДолжника,
        залог,
        задаток,
        средстваАУ,
        касса,
        Деньги_третьих_лиц,
        основнойСчет,
        собственныеСредстваКУ
    }

    public enum КатегорияОперации
    {
        доход,
        расход,
        перенос
    }

    /// <summary>Details of an operation; for a transfer, the group it leaves.</summary>
    public class Детали
    {
        public class ДеталиПереноса
        {
            public ТипУчетнойГруппы сУчетнойГруппы;
        }

        public ДеталиПереноса деталиПереноса;
    }

    public class Банковский_счёт
    {
        public string Банк;
        public string Счёт;
    }

    /// <summary>The other side of a payment.</summary>
    public class Контрагент
    {
        public string Наименование;
    }
}
