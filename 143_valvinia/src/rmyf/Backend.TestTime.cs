/*
 * Sets a test time from a URL argument. time_set parses use-test-time, with a T separator turned
 * into a space, and passes the result to m_SetTime when that hook is set. A missing argument does
 * nothing.
 */
using System;
using System.Collections.Generic;

using b=valvinia.bend;


namespace valvinia.rmyf {

    public partial class Backend {

        #region Сервисные модальные формы
        public System.Action<System.DateTime> m_SetTime=null;
        #endregion

        

        #region Обработчики событий

        public valvinia.bend.Response time_set(Dictionary<string, string> url_args){
            string val;
            if(url_args.TryGetValue("use-test-time",out val)) {
                DateTime dtval=DateTime.Parse(val.Replace("T"," "));
                if(null!=m_SetTime) m_SetTime(dtval);
            }
            return b.Response.create_ok();
        }
        #endregion


    }

}
