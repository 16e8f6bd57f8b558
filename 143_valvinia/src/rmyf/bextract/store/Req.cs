namespace valvinia.rmyf.bextract.store
{
    using Xml = System.Xml.Serialization;

    using wbi = valvinia.wbi;

    using wbi_ForScripting = valvinia.wbi.ForScripting;

    /// <summary>
    /// Запрос операции "создания новой записи"
    /// </summary>
    /// <remarks>json -> Req</remarks>
    public class Req
    {
        public string В_процедуре;
        public string За_период;
        public string По_счетам;
        public valvinia.bend.select2.Item выбранная_процедура;
        public valvinia.bend.select2.Item выбранный_счёт;
        /// <summary>
        /// Both dates stay as the strings sent from the page; nothing is parsed here.
        /// </summary>
        public Период выбранный_период;

        /// <summary>
        /// wbi.ForScripting.json содержит .json в виде объекта - для JS этот объект .json
        /// </summary>
        public static implicit operator Req(wbi_ForScripting.json json)
            => wbi_ForScripting.from_json<Req>(json.content);

        public class Период
        {
            public string с_даты;
            public string по_дату;
        }
    }
}
