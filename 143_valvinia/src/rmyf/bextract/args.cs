namespace valvinia.rmyf.bextract
{
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Предельные аргументы для базового механизма конвертирования Dictionary -> Args
    /// </summary>
    public class Args : valvinia.bend.Args
    {
        public string id_BExtract;

        /// <summary>
        /// Заполняет значения полей из param, остальные - как задано конструктором
        /// </summary>
        public override void fill_from(Dictionary<string, string> url_args)
        {
            // A missing key leaves id_BExtract null, because TryGetValue writes the default on a
            // miss.
            url_args.TryGetValue("id_BExtract", out id_BExtract);
        }

        /// <summary>
        /// Lets a URL argument dictionary be assigned directly where Args is expected.
        /// </summary>
        public static implicit operator Args(Dictionary<string, string> url_args)
            => valvinia.bend.Args.from<Args>(url_args);
    }
}
