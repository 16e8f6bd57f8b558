using App.Controls;

namespace App.Binding
{
    ///<summary>Вспомогательный класс, который помогает копировать контактные данные</summary>
    internal class NameCopier
    {
		/// <summary>Копирует атрибуты (поля) одного контакта в другой контакт</summary>
		/// <param name="pSrc">Исходный контакт, из которого надо скопировать данные</param>
		/// <param name="pDest">Контакт, в который надо скопировать данные</param>
		public static void CopyName(IRecipientContact pSrc, IRecipientContact pDest)
		{
			pDest.Email(pSrc.Email());
			pDest.Fax(pSrc.Fax());
			pDest.Phone(pSrc.Phone());
			// The alias is taken from the entity name and the contact from the alias. This
			// crossing matches CopyPersonFields and the XML writer.
			pDest.SetAlias(pSrc.GetEntityName());
			pDest.SetContact(pSrc.GetAlias());
		}
    }
}
