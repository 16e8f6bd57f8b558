/*
 * Base for error tasks that keep both the caught Exception and the procedure it concerns.
 */
using System;

namespace GARTARO.Robot
{
    public abstract class АЗадача_при_ошибки : Задача, IДля_процедуры
    {
        public Exception ex { get; set; }

        public Процедура процедура { get; set; }
    }
}
