/*
 * Abstract base for the binding handed to the rpss module across the AppDomain boundary. As a
 * MarshalByRefObject it is reached through a remoting proxy, and a private sponsor keeps its lease
 * alive until Dispose is called.
 */
namespace valvinia.mod.rpss.bind_ama
{
	using System;
	using log4net;
	using System.Runtime.Remoting.Lifetime;

    public abstract class Tested_over_ama_db : MarshalByRefObject, IМетоды
	{
        private readonly ILog _log = LogManager.GetLogger("Tested_over_ama_db");
		private bool _isDisposed;

        //адрес сервиса RPSS
        public abstract string url_сервиса_rpss();

        public abstract bool использовать_параметры_прокси(ref string proxy_host, ref int proxy_port, ref string proxy_login, ref string proxy_password);

        public abstract void Зарегистрировать_Exception(string ClassName, string Message, string StackTrace);


        private class Sponsor : ISponsor
        {
            public bool IsNeedBreak;

            public TimeSpan Renewal(ILease lease)
            {
                // Once Dispose sets IsNeedBreak, the sponsor stops renewing, so the lease expires
                // and the object can be collected.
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
            // Lease times can be set only while the lease is in its Initial state. Here each call
            // extends the lease to at least 5 seconds, and the sponsor is asked to renew when the
            // lease runs out.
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

            _sponsor.IsNeedBreak = true;
            _isDisposed = true;
        }
	}
}
