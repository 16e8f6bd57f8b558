/*
 * Abstract base for permission commands that check an int meeting phase. Subclasses supply
 * ErrorMessage and the single-value IsValid, HelpText defaults to the StringsRes.forRBMessages
 * resource, and the list overload throws NotSupportedException unless overridden.
 */
using System;
using System.Collections.Generic;
using amod.rsks.seed;

namespace App.Messages
{
    abstract class CommandBase : IValueValidator<int>
    {
        public const string foRBMessages = "Недостаточно прав для проведения данной операции. Обратитесь к администраторам системы.";

        public abstract string ErrorMessage { get; }

        public virtual string HelpText
        {
            get
            {
                return StringsRes.forRBMessages;
            }
        }

        public abstract bool IsValid(int p);

        public virtual bool IsValid(IList<int> p)
        {
            throw new NotSupportedException();
        }
    }
}
