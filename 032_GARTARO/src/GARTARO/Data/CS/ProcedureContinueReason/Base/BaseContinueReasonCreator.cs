/*
 * Bridges the non-generic IContinueReasonCreator to a typed enum: the public method casts its Enum
 * argument to TEnum and passes it, with the other arguments, to the protected overload of the
 * subclass.
 */
using GARTARO.Data.CS.ProcedureContinueReason.Interface;
using System;

namespace GARTARO.Data.CS.ProcedureContinueReason.Base
{
    public abstract class BaseContinueReasonCreator<TEnum> : IContinueReasonCreator where TEnum : Enum
    {
        protected abstract string GetTextByContinueReason(TEnum reason, string customFormulation = null, string separator = ", ");

        public string GetTextByContinueReason(Enum reason, string customFormulation = null, string separator = ", ")
        {
            // A null reason is treated as default(TEnum), the zero value of the enum.
            if (reason == null)
            {
                return GetTextByContinueReason(default(TEnum), customFormulation, separator);
            }

            // Throws InvalidCastException if the boxed value belongs to a different enum type.
            return GetTextByContinueReason((TEnum)reason, customFormulation, separator);

        }
    }
}
