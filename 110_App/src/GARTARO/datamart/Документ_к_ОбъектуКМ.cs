using System.Collections.Generic;

namespace gartaro.datamart
{
    public class Документ_к_ОбъектуКМ
    {
        public string filename;
        public string md5;
        public int size;
    }

    /// <summary>
    /// Digest of one item and its attached documents, used to tell which items have changed.
    /// </summary>
    public class ОбъектКМ_для_экспозиции_digest
    {
        public string ID_Object;
        public string md5;
        public List<Документ_к_ОбъектуКМ> Документы = new List<Документ_к_ОбъектуКМ>();
    }

    public class Документ_для_экспозиции_на_загрузку
    {
        public string ID_Object;
        public string filename;
        public byte[] content;
    }

    /// <summary>
    /// One page of item digests. The page starts after after_ID_Object; total_count and
    /// count_after_ID_Object let the caller tell whether more pages remain.
    /// </summary>
    public class Имущество_для_экспозиции_digest
    {
        public List<ОбъектКМ_для_экспозиции_digest> portion;
        public int total_count;
        public string after_ID_Object;
        public int count_after_ID_Object;
        public string id_MProcedure;
    }
}
