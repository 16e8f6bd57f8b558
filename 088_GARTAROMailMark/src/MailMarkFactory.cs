/*
 * Public entry point that builds the internal MailMarkController from an optional connection and
 * statistics callback.
 */
using System;
using System.Data;

namespace GARTARO.MailMark
{
    public static class MailMarkFactory
    {
        public static Interface.IMailMarkController GetMailInMarkController(IDbConnection connection = null, Action<Model.MarkStatisticSection> sendStatisticAction = null)
            => new Controller.MailMarkController(connection, sendStatisticAction);
    }
}
