using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using gartaro.datamart;
using Xunit;

public class ExposureSyncTests
{
    /// <summary>The property objects of the procedure as the program holds them.</summary>
    class Source : IИсточник_имущества_в_LORDATEC_для_экспозиции2
    {
        public readonly SortedDictionary<string, (ОбъектКМ_для_экспозиции obj, string[] docs)> Objects = new SortedDictionary<string, (ОбъектКМ_для_экспозиции, string[])>(StringComparer.Ordinal);

        public IEnumerator<ОбъектКМ_для_экспозиции_digest> Читать_все_объекты_КМ(Процедура_над_должником процедура) =>
            Objects.Values.Select(o => Digest(o.obj.ID_Object, o.obj.md5(), o.docs)).GetEnumerator();
        public ОбъектКМ_для_экспозиции Получить_объект_КМ(Процедура_над_должником процедура, string id) => Objects[id].obj;
        public List<ОбъектКМ_для_экспозиции> Получить_объекты_КМ(Процедура_над_должником процедура, IList<string> ids) => ids.Select(i => Objects[i].obj).ToList();
        public Документ_для_экспозиции_на_загрузку Подготовить_документ_для_загрузки(Процедура_над_должником процедура, string id, string filename) =>
            new Документ_для_экспозиции_на_загрузку { ID_Object = id, filename = filename, content = Encoding.UTF8.GetBytes(filename) };
    }

    /// <summary>The data mart's exposure store: digests by page of two, storing and deleting objects and documents.</summary>
    class DataMart : IExposure_client
    {
        public readonly SortedDictionary<string, (string md5, List<string> docs)> Objects = new SortedDictionary<string, (string, List<string>)>(StringComparer.Ordinal);

        public Имущество_для_экспозиции_digest GetExposureAssetDigestsOrderedBy_ID_Object(Процедура_над_должником процедура, string after_ID_Object = null, int max_portion_size = 100) =>
            new Имущество_для_экспозиции_digest
            {
                id_MProcedure = "P1", total_count = Objects.Count,
                portion = Objects.Where(o => after_ID_Object == null || string.CompareOrdinal(o.Key, after_ID_Object) > 0).Take(2)
                    .Select(o => Digest(o.Key, o.Value.md5, o.Value.docs.ToArray())).ToList()
            };

        public Client.BaseResponse StoreExposureAssets(string id_MProcedure, Имущество_для_экспозиции имущество)
        {
            foreach (var id in имущество.ID_Object_ОбъектовКМ_для_удаления) Objects.Remove(id);
            foreach (var o in имущество.ОбъектыКМ)
                Objects[o.ID_Object] = (o.md5(), Objects.TryGetValue(o.ID_Object, out var old) ? old.docs : new List<string>());
            return new Client.BaseResponse { ok = true };
        }

        public void StoreExposureDocument(string id_MProcedure, Документ_для_экспозиции_на_загрузку документ) => Objects[документ.ID_Object].docs.Add(документ.filename);
        public void DeleteExposureDocuments(string id_MProcedure, string ID_Object, List<string> filenames) => Objects[ID_Object].docs.RemoveAll(filenames.Contains);
    }

    static ОбъектКМ_для_экспозиции_digest Digest(string id, string md5, string[] docs) => new ОбъектКМ_для_экспозиции_digest
    {
        ID_Object = id, md5 = md5, Документы = docs?.Select(d => new Документ_к_ОбъектуКМ { filename = d }).ToList()
    };

    static ОбъектКМ_для_экспозиции Obj(string id, string name) => new ОбъектКМ_для_экспозиции { ID_Object = id, Краткое_наименование = name, Категория = "Недвижимость" };

    [Fact]
    public void Exposure_sync_makes_the_data_mart_hold_the_procedure_property_and_its_photos()
    {
        var source = new Source();
        source.Objects["A"] = (Obj("A", "Квартира, 45 кв.м"), new[] { "a.jpg", "plan.jpg" });
        source.Objects["B"] = (Obj("B", "Автомобиль"), new[] { "b.jpg" });
        source.Objects["D"] = (Obj("D", "Гараж"), new string[0]);
        var mart = new DataMart();
        mart.Objects["A"] = (Obj("A", "Квартира").md5(), new List<string> { "a.jpg", "old.jpg" });
        mart.Objects["C"] = (Obj("C", "Сарай").md5(), new List<string>());
        mart.Objects["D"] = (source.Objects["D"].obj.md5(), new List<string> { "d.jpg" });
        var stored = new List<string>();
        var exchange = new Обмен_данных_экспозиции_КМ(source, mart);
        exchange.on_Отправлена_информация_об_объектах_на_витрину += (saved, deleted) => stored.AddRange(saved.Select(o => o.ID_Object));

        exchange.Синхронизировать_объекты_КМ_на_экспозицию(new Процедура_над_должником());

        Assert.Equal(new[] { "A", "B", "D" }, mart.Objects.Keys);
        // The unchanged object is not sent again; its removed photo is deleted.
        Assert.Equal(new[] { "A", "B" }, stored);
        Assert.Equal(source.Objects["A"].obj.md5(), mart.Objects["A"].md5);
        Assert.Equal(new[] { "a.jpg", "plan.jpg" }, mart.Objects["A"].docs.OrderBy(d => d));
        Assert.Equal(new[] { "b.jpg" }, mart.Objects["B"].docs);
        Assert.Empty(mart.Objects["D"].docs);
    }

    [Fact]
    public void An_object_on_both_sides_whose_source_has_no_document_list_is_synced()
    {
        var source = new Source();
        source.Objects["A"] = (Obj("A", "Квартира"), null);
        var mart = new DataMart();
        mart.Objects["A"] = (Obj("A", "Квартира").md5(), new List<string> { "a.jpg" });

        new Обмен_данных_экспозиции_КМ(source, mart).Синхронизировать_объекты_КМ_на_экспозицию(new Процедура_над_должником());

        Assert.Empty(mart.Objects["A"].docs);
    }
}
