/*
 * Fills all six cases of a declined name with empty DeclensionFIO objects on construction.
 */
using System;

namespace OBVEVO.Domain.Declension
{
    [Serializable()]
    public class DeclensionFIOInfo : Declension<DeclensionFIO>
    {
        /// <summary>
        /// Конструктор
        /// </summary>
        public DeclensionFIOInfo()
        {
            // Each case gets its own object, so filling one case leaves the others unchanged.
            Nominative = new DeclensionFIO();
            Genitive = new DeclensionFIO();
            Dative = new DeclensionFIO();
            Accusative = new DeclensionFIO();
            Ablative = new DeclensionFIO();
            Prepositional = new DeclensionFIO();
        }
    }
}
