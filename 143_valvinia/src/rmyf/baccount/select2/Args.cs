namespace valvinia.rmyf.baccount.select2
{
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Предельные аргументы для базового механизма конвертирования Dictionary -> Args
    /// </summary>
    public class Args : valvinia.bend.select2.Args
    {
        public string id_debtor;

        /// <summary>
        /// Заполняет значения полей из param, остальные - как задано конструктором
        /// </summary>
        public override void fill_from(Dictionary<string, string> url_args)
        {
            // Base fields are filled first, then id_debtor, which is null when the key is absent.
            base.fill_from(url_args);
            url_args.TryGetValue("id_debtor", out id_debtor);
        }

        public static implicit operator Args(Dictionary<string, string> url_args)
            => valvinia.bend.Args.from<Args>(url_args);
    }
}
