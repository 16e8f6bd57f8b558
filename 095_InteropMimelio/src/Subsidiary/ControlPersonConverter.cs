/*
 * Copies each field of one API control-person record into the model the rest of the code uses, one
 * to one, deriving only whether the person is physical.
 */
using System;
using Interop.Mimelio.Subsidiary.Model;

namespace Interop.Mimelio.Subsidiary
{
    /// <summary>
    /// Представляет конвертор КДЛ.
    /// </summary>
    public static class ControlPersonConverter
    {
        /// <summary>
        /// Конвертирует модель ответа из АПИ в модель КДЛ.
        /// </summary>
        /// <param name="mimelioCommissioner">Найденные КДЛ из справки.</param>
        public static MimelioControlPersonV2 ConvertToControlPerson(MimelioCommissioner mimelioCommissioner)
        {
            // IsPhysical is true exactly when the record has no OGRN. For example, ogrn null or ""
            // gives a physical person, and any OGRN text gives a legal entity. A null record
            // throws NullReferenceException on the first field read.
            var controlPerson = new MimelioControlPersonV2()
            {
                Firstname = mimelioCommissioner.FirstName,
                Inn = mimelioCommissioner.Inn,
                IsPhysical = String.IsNullOrEmpty(mimelioCommissioner.Ogrn),
                Lastname = mimelioCommissioner.LastName,
                Middlename = mimelioCommissioner.MiddleName,
                Ogrn = mimelioCommissioner.Ogrn,
                StartControlDate = mimelioCommissioner.StartDate,
                WorkPosition = mimelioCommissioner.Post
            };

            return controlPerson;
        }
    }
}
