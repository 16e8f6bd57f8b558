using GARTARO.Robot.MHelpers;
using GARTARO.Norbebex;

namespace GARTARO.Robot.task.Собрание_кредиторов
{
    /// <summary>
    /// Task to hold the creditors' meeting on the property sale procedure. The description varies
    /// by procedure type.
    /// </summary>
    class ПровестиПоИнвентаризации : AЗадача_для_процедуры
    {
        public override string Формулировка
        {
            get
            {
                return "Провести СК об утверждении порядка продажи имущества";
            }
        }

        public override string КраткаяФормулировка
        {
            get
            {
                return "провести СК";
            }
        }

        public override string ОписаниеЗадачи
        {
            get
            {
                // The КП text keeps the source indentation inside its verbatim literal. The РИ and
                // fallback texts start their second line at column zero.
                if (процедура.типПроцедуры == Процедура.ТипПроцедуры.КП)
                {
                    return @"Для того, чтобы назначить собрание кредиторов перейдите в раздел Собрания и выберете пункт Собрание кредиторов, укажите дату, время и место проведения собрания,
                порядок ознакомления с материалами, подлежащими рассмотрению собранием кредиторов";
                }
                else if (процедура.типПроцедуры == Процедура.ТипПроцедуры.РИ)
                {
                    return @"Для того, чтобы назначить собрание кредиторов перейдите в раздел Собрания и выберете пункт Собрание кредиторов,
укажите дату, время и место проведения собрания,а также порядок ознакомления с материалами, подлежащими рассмотрению собранием кредиторов";
                }
                else
                {
                    // The fallback covers every type other than КП and РИ.
                    return @"Для того, чтобы назначить собрание кредиторов перейдите в раздел Собрания и выберете пункт Собрание кредиторов,
укажите дату, время и место проведения собрания,а также порядок ознакомления с материалами, подлежащими рассмотрению собранием кредиторов";
                }
            }
        }
    }
}
