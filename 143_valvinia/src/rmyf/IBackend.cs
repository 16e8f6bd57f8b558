/*
 * Top-level backend contract joining the sync, statement, service, debtor and bank-account
 * operations. It adds setting the owning control, setting time from URL arguments, storing an
 * opened document's HTML and recording exceptions.
 */
using valvinia.bend;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml.Serialization;
using valvinia.db;
using valvinia.brilevan.auth;
using valvinia.mod;
using valvinia.mod.rmyf;
using log4net;
using log4net.Config;
using log4net.Util;

namespace valvinia.rmyf
{
    //верхнеуровневый интерфейс бэкэнда
    public interface IBackend :
        sync.IBackend,
        bextract.IBackend,
        service.IBackend,
        debtor.IBackend,
        baccount.IBackend
    {
        Control owner { set; }
        Response time_set(Dictionary<string, string> url_args);
        Response store_open_document(bextract.Args args, string html_body);
        void Зарегистрировать_Exception(System.Exception ex);
    }
}
