/*
 * Adapts the Tested_over_ama_db base to this program. Settings are read from
 * gartaro.ConfigurationManager.AppSettings in the constructor, the contract number and token come
 * from the IDocumentSource, and proxy values come from AppConfig. Reported exceptions go both to
 * the source and to log4net.
 */
using valvinia;
using valvinia.mod.rsem.bind_ama;
using AmaCore;
using App.Resources;
using log4net;
using System;
using System.Collections.Generic;

namespace Efrsb.Messages
{
    public class AmaDbBinding : Tested_over_ama_db
    {
        private readonly Dictionary<string, string> appSettings;
        private readonly IDocumentSource source;
        private ILog log = LogManager.GetLogger(typeof(AmaDbBinding));

        public AmaDbBinding(IDocumentSource source)
        {
            appSettings = NameValueCollectionU.ToSerialize(gartaro.ConfigurationManager.AppSettings);
            this.source = source;
        }

        /// <summary>
        /// If the settings conversion gave null, each access returns a fresh empty dictionary, so
        /// callers never receive null.
        /// </summary>
        public override Dictionary<string, string> AppSettings => appSettings ?? new Dictionary<string, string>();

        public override string номер_договора_на_LORDATEC() => source?.ReadDescription();

        public override string токен_короткоживущей_лицензии_на_LORDATEC() => source.A();

        /// <summary>
        /// When UseSystemProxy is off, this returns false and leaves all four ref arguments as the
        /// caller passed them.
        /// </summary>
        public override bool использовать_параметры_прокси(ref string host, ref int port, ref string user, ref string password)
        {
            if (!AppConfig.k().UseSystemProxy)
            {
                return false;
            }
            host = AppConfig.k().ProxyHost;
            port = AppConfig.k().ProxyPort;
            user = AppConfig.k().ProxyUser;
            password = AppConfig.k().ProxyPassword;
            return true;
        }

        /// <summary>
        /// The source call is skipped when source is null, but the log entry is written in either
        /// case.
        /// </summary>
        public override void Зарегистрировать_Exception(string typeName, string message, string stackTrace)
        {
            source?.A(typeName, message, stackTrace);
            log.Error(StringTable.CGN(), new BindingException(typeName, message, stackTrace));
        }

        public override void учесть_сгенерированный_документ(valvinia.mod.IПроцедура procedure, string documentName, string filePath, bool flag = false)
        {
        }

        /// <summary>
        /// Wraps strings reported from elsewhere so log4net prints the supplied message and stack
        /// trace instead of this object's own. ToString shows the type name, or the base text when
        /// that is null.
        /// </summary>
        private class BindingException : Exception
        {
            private readonly string typeName;
            private readonly string message;
            private readonly string stackTrace;

            public BindingException(string typeName, string message, string stackTrace) : base(message)
            {
                this.typeName = typeName;
                this.message = message;
                this.stackTrace = stackTrace;
            }

            public override string Message => message;

            public override string StackTrace => stackTrace;

            public override string ToString() => typeName ?? base.ToString();
        }
    }
}
