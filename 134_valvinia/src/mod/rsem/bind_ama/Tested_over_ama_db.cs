/*
 * Abstract base for the binding passed to the rsem module across the AppDomain boundary, which
 * also serves as its document generator. Subclasses supply settings, licence data, proxy
 * parameters, error reporting and the recording of generated documents, while this class manages
 * the remoting lease.
 */
namespace valvinia.mod.rsem.bind_ama
{
	using System;
	using System.Collections.Generic;
	using log4net;
	using System.Runtime.Remoting.Lifetime;

    public abstract class Tested_over_ama_db : MarshalByRefObject, valvinia.mod.bind_gartaro.IМетоды, valvinia.mod.bind_gartaro.IГенератор_документов
    {
        private readonly ILog _log = LogManager.GetLogger("Tested_over_ama_db");
		private bool _isDisposed;

		public abstract Dictionary<string, string> AppSettings
		{
			get;
		}

		//номер договора, на основании которого предоставлен доступ к библиотеке LORDATEC
		public abstract string номер_договора_на_LORDATEC();

		//Токен короткоживущей лицензии на LORDATEC
		public abstract string токен_короткоживущей_лицензии_на_LORDATEC();

		public abstract bool использовать_параметры_прокси(ref string proxy_host, ref int proxy_port, ref string proxy_login, ref string proxy_password);

		public abstract void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace);

		public abstract void учесть_сгенерированный_документ(valvinia.mod.IПроцедура процедура
			, string локальный_путь_к_файлу_в_файловом_хранилище_процедуры
			, string file_body_html
			, bool открыть_UI = false);

        private class Sponsor : ISponsor
        {
            public bool IsNeedBreak;

            public TimeSpan Renewal(ILease lease)
            {
                // After Dispose the sponsor returns zero, which ends renewal and lets the lease
                // lapse; until then each renewal extends the lease by RenewOnCallTime.
                if (IsNeedBreak)
                {
                    return TimeSpan.Zero;
                }

                if (lease == null)
                {
                    return TimeSpan.Zero;
                }
                return lease.RenewOnCallTime;
            }
        }

        private Sponsor _sponsor = new Sponsor();

        public override object InitializeLifetimeService()
        {
            var lifetime = (base.InitializeLifetimeService() as ILease);
            // Settings can be changed only while the lease is Initial; after that, the 5-second
            // times and the registered sponsor decide how long the proxy stays usable.
            if (lifetime.CurrentState == LeaseState.Initial)
            {
                lifetime.InitialLeaseTime = TimeSpan.FromSeconds(5d);
                lifetime.RenewOnCallTime = TimeSpan.FromSeconds(5d);
                lifetime.Register(this._sponsor);
            }
            return lifetime;
        }

        public void Dispose()
        {
            if (_isDisposed)
            {
                return;
            }

            // Dispose only stops lease renewal; the object stays usable until its lease runs out.
            _sponsor.IsNeedBreak = true;
            _isDisposed = true;
        }
    }
}
