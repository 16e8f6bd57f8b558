/*
 * Bank-account part of the backend, answering a select2 lookup request for bank accounts.
 */
using valvinia.bend;
using valvinia.brilevan;
using valvinia.mod.rmyf;
using System.Windows.Forms;
using valvinia.mod;
using log4net;
using log4net.Config;
using log4net.Util;

namespace valvinia.rmyf.baccount
{
    public interface IBackend
    {
        select2.Response baccount_select2(select2.Args args);
    }
}
