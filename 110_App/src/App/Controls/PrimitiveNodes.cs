/*
 * Defines three fields. The two name fields, keyed 'Y' and 'U', have an empty Apply, so they
 * contribute only their StringTable texts and keys to FieldRegistry's NameFields group.
 * ContactField, keyed 'q', writes text that passes the ao() check through W.h().a.
 */
using App.Import2;
using App.Resources;

namespace App.Controls
{
/// <summary>[Примитивная нода] ФИО руководителя лица</summary>
	public class HeadNameField:global::App.Import2.ITextDocument
    {
        public const string HeadNameLabel = "ФИО руководителя";

        #region Параметры, формируемые инструентом

        public string Finish()
        {
            return (StringTable.BxK());
        }


        public void SetValue(string value)
        {
        }


        /// <summary>
        /// Both name fields return the same dPn entry here.
        /// </summary>
        public string ReadLastSequence()
        {
            return (StringTable.dPn());
        }


        public char GetProcessedCount()
        {
            return 'Y';
        }
        /// <summary>
        /// Empty: text routed to this field is accepted and discarded, and the target is not even
        /// cast.
        /// </summary>
        public void Apply(string txt, global::App.Import2.ITypeProvider obj)
        {
        }
        #endregion

        #region Параметры, формируемые вручную

        public static global::App.Controls.HeadNameField Instance = new global::App.Controls.HeadNameField();
        #endregion
    }
/// <summary>[Примитивная нода] ФИО физического лица</summary>
	public class PersonNameField:global::App.Import2.ITextDocument
    {
        public const string PersonNameLabel = "ФИО физического лица";

        #region Параметры, формируемые инструентом

        public string Finish()
        {
            return (StringTable.Bxk());
        }


        public void SetValue(string value)
        {
        }


        public string ReadLastSequence()
        {
            return (StringTable.dPn());
        }


        public char GetProcessedCount()
        {
            return 'U';
        }
        /// <summary>
        /// Empty like HeadNameField.Apply, so the target is left unchanged.
        /// </summary>
        public void Apply(string txt, global::App.Import2.ITypeProvider obj)
        {
        }
        #endregion

        #region Параметры, формируемые вручную

        public static global::App.Controls.PersonNameField Instance = new global::App.Controls.PersonNameField();
        #endregion
    }
	public class ContactField : global::App.Import2.ITextDocument
	{
		public string Finish()
		{
			return (StringTable.dPO());
		}

		public void SetValue(string value)
		{
		}

		public string ReadLastSequence()
		{
			return (StringTable.BvK());
		}

		public char GetProcessedCount()
		{
			return 'q';
		}

		/// <summary>
		/// Writes the same h().a slot that AddressParsingField fills from its loose match, so for a
		/// given target whichever Apply runs later decides the value. A non-W target throws
		/// InvalidCastException.
		/// </summary>
		public void Apply(string text, global::App.Import2.ITypeProvider target)
		{
            if (text != StringTable.ao())
            {
			((global::App.Adapters2.W)(object)target).h().a(text);
            }
		}

		public static ContactField Instance = new ContactField();
	}
}
