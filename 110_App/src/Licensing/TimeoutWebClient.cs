using System;
using System.Net;
using AmaCore;

namespace Licensing
{
    public class TimeoutWebClient : WebClient
    {
        //Переопределяем в наследнике метод GetWebRequest(), который
        // вызывается для создания объекта WebRequest.
        protected override WebRequest GetWebRequest(Uri address)
        {
            //Вызываем оригинальный метод
            //для заполнения реквизитов WebRequest
            WebRequest request = base.GetWebRequest(address);
            request.Timeout = AppConfig.k().D();

            // И добавляем требуемую информацию.
            ((HttpWebRequest)request).KeepAlive = false;
            ((HttpWebRequest)request).ProtocolVersion = HttpVersion.Version10;
            ((HttpWebRequest)request).AllowWriteStreamBuffering = false;

            return request;
        }    
    }
}
