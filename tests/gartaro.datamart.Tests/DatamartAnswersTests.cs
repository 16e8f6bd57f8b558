using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading.Tasks;
using gartaro.datamart;
using Xunit;

/// <summary>
/// The data mart's answers as the client reads them (a local HTTP server on this machine stands for the data mart,
/// at the address the program gives the client: the DataMartLink setting with "/api.php").
/// </summary>
public class DatamartAnswersTests
{
    /// <summary>Answers each request by the first key its path ends with, else {"ok":true}; records "path?query".</summary>
    internal static HttpListener Serve(Dictionary<string, string> answers, List<string> asked, out string apiUrl)
    {
        var probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start(); int port = ((IPEndPoint)probe.LocalEndpoint).Port; probe.Stop();
        var listener = new HttpListener();
        listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        listener.Start();
        Task.Run(() =>
        {
            while (listener.IsListening)
            {
                HttpListenerContext ctx;
                try { ctx = listener.GetContext(); } catch (Exception) { return; }
                var path = ctx.Request.Url.AbsolutePath;
                lock (asked) asked.Add(path.Substring(path.LastIndexOf('/') + 1) + ctx.Request.Url.Query);
                var body = Encoding.UTF8.GetBytes(answers.Where(a => path.EndsWith(a.Key)).Select(a => a.Value).FirstOrDefault() ?? "{\"ok\":true}");
                ctx.Response.ContentType = "application/json; charset=utf-8";
                ctx.Response.OutputStream.Write(body, 0, body.Length);
                ctx.Response.Close();
            }
        });
        apiUrl = $"http://127.0.0.1:{port}/api.php";
        return listener;
    }

    [Fact]
    public void Work_calendars_from_the_data_mart_give_the_working_days_of_the_year()
    {
        var asked = new List<string>();
        var listener = Serve(new Dictionary<string, string> { ["/GetWcalendar"] =
            "[{\"Год\":2031,\"Регион\":{\"ОКАТО\":\"45\",\"Наименование\":\"Москва\"},\"Revision\":7,\"Дни_календаря\":" +
            "{\"Январь\":[{\"день\":\"1\",\"рабочий\":\"0\"},{\"день\":\"2\",\"рабочий\":\"0\"}],\"Февраль\":[{\"день\":\"1\",\"рабочий\":\"1\"}]}}]" }, asked, out var url);
        var fm = Path.Combine(Path.GetTempPath(), "wcal-" + Guid.NewGuid().ToString("N"));
        try
        {
            Рабочие_календари.Использовать_путь_к_файловому_хранилищу(fm);
            Рабочие_календари.Обновить_с_сервера(new Client(url), null, 24);

            Assert.Equal(new[] { false, false, true }, Рабочие_календари.Дни_года(2031));
            Assert.True(File.Exists(Path.Combine(fm, "Рабочие календари", "2031_45.json")));
        }
        finally { listener.Stop(); if (Directory.Exists(fm)) Directory.Delete(fm, true); }
    }

    class Source : IИсточник_имущества_в_LORDATEC_для_экспозиции2
    {
        public readonly ОбъектКМ_для_экспозиции Flat = new ОбъектКМ_для_экспозиции { ID_Object = "A", Краткое_наименование = "Квартира", Категория = "Недвижимость" };
        public IEnumerator<ОбъектКМ_для_экспозиции_digest> Читать_все_объекты_КМ(Процедура_над_должником процедура) =>
            new List<ОбъектКМ_для_экспозиции_digest> { new ОбъектКМ_для_экспозиции_digest { ID_Object = "A", md5 = Flat.md5(),
                Документы = new List<Документ_к_ОбъектуКМ> { new Документ_к_ОбъектуКМ { filename = "a.jpg" } } } }.GetEnumerator();
        public ОбъектКМ_для_экспозиции Получить_объект_КМ(Процедура_над_должником процедура, string id) => Flat;
        public List<ОбъектКМ_для_экспозиции> Получить_объекты_КМ(Процедура_над_должником процедура, IList<string> ids) => ids.Select(i => Flat).ToList();
        public Документ_для_экспозиции_на_загрузку Подготовить_документ_для_загрузки(Процедура_над_должником процедура, string id, string filename) =>
            new Документ_для_экспозиции_на_загрузку { ID_Object = id, filename = filename, content = Encoding.UTF8.GetBytes(filename) };
    }

    [Fact]
    public void Exposure_sync_deletes_the_photo_removed_since_and_sends_the_unchanged_one_not_again()
    {
        var source = new Source();
        var asked = new List<string>();
        var listener = Serve(new Dictionary<string, string> { ["/GetExposureAssetDigestsOrderedBy_ID_Object"] =
            "{\"id_MProcedure\":\"P1\",\"total_count\":1,\"portion\":[{\"ID_Object\":\"A\",\"md5\":\"" + source.Flat.md5() +
            "\",\"Документы\":[{\"filename\":\"a.jpg\",\"md5\":\"1\",\"size\":5},{\"filename\":\"old.jpg\",\"md5\":\"2\",\"size\":7}]}]}" }, asked, out var url);
        try
        {
            new Обмен_данных_экспозиции_КМ(source, new Client(url)).Синхронизировать_объекты_КМ_на_экспозицию(new Процедура_над_должником());
        }
        finally { listener.Stop(); }

        Assert.Equal(new[] { "GetExposureAssetDigestsOrderedBy_ID_Object?max_portion_size=100", "DeleteExposureDocuments?id_MProcedure=P1&ID_Object=A" }, asked);
    }
}
