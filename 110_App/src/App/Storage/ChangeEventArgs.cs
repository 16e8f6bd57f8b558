using System;
using System.Xml.Serialization;
using System.Collections;
using System.Windows.Forms;
using System.Data.SqlClient;
using App.Resources;

namespace App.Storage
{
	#region Наблюдатели

	/// <summary>
	/// Событие - изменение сущности.
	/// </summary>
	public class ChangeEventArgs : System.EventArgs
	{

		/// <summary>
		/// Конструктор.
		/// </summary>
		/// <param name="source">Объект, сгенерировавший событие</param>
		/// <param name="reason">Вид внесенных в сущность изменений</param>
		public ChangeEventArgs (object source, string reason)
		{
			// When raised by ObservableDictionary, source is the affected key, not the dictionary.
			this.source = source;
			this.reason = reason;
		}

		/// <summary>Объект, сгенерировавший событие</summary>
		public object GetSource ()
		{
			return this.source;
		}

		/// <summary>Вид внесенных в сущность изменений</summary>
		public string GetReason ()
		{
			return this.reason;
		}

		private object source;
		private string reason;

	}

	/// <summary>
	/// Источник событий.
	/// </summary>
	public class ObservableDictionary : System.Collections.DictionaryBase
	{

		/// <summary>
		/// Действия по обеспечению доступа к сущности для наблюдателей.
		/// </summary>
		public void AddChangedHandler (SectionHandler handler)
		{
			// Subscribing needs no lock. Delegates are immutable, so Combine builds a new
			// invocation list. CompareExchange publishes it only if no other thread replaced the
			// field in the meantime; otherwise the loop retries with the newer value.
			SectionHandler current = this.changed;
			SectionHandler witness;
			do {
				witness = current;
				SectionHandler added = (SectionHandler) System.Delegate.Combine (witness, handler);
				current = System.Threading.Interlocked.CompareExchange (ref this.changed, added, witness);
			} while ((object) current != (object) witness);
		}


		/// <summary>
		/// Действия по отключению наблюдателей от сущности.
		/// </summary>
		public void RemoveChangedHandler (SectionHandler handler)
		{
			SectionHandler current = this.changed;
			SectionHandler witness;
			do {
				witness = current;
				// Delegate.Remove drops the last matching entry. Removing a handler that was never
				// added leaves the list unchanged.
				SectionHandler removed = (SectionHandler) System.Delegate.Remove (witness, handler);
				current = System.Threading.Interlocked.CompareExchange (ref this.changed, removed, witness);
			} while ((object) current != (object) witness);
		}


		#region Члены IDictionary

		/// <summary>
		/// Возвращает или задает элемент с указанным именем.
		/// </summary>
		/// <param name="key">Имя элемента.</param>
		public App.Controls2.NamedGroup this[object key]
		{
			get { return (App.Controls2.NamedGroup) this.Dictionary[key]; }
			// Assigning through the indexer raises no change event.
			set { this.Dictionary[key] = value; }
		}

		/// <summary>Возвращает имена сущностей.</summary>
		public ICollection GetKeys ()
		{
			return this.Dictionary.Keys;
		}

		/// <summary>Возвращает ссылки на сущности.</summary>
		public ICollection GetValues ()
		{
			return this.Dictionary.Values;
		}
		#endregion


		/// <summary>
		/// Внесение сущности в реестр источника.
		/// </summary>
		public void AddEntry (object key, App.Controls2.NamedGroup value)
		{
			// Dictionary.Add throws on a null or duplicate key before the event is raised, so a
			// failed add notifies nobody.
			this.Dictionary.Add (key, value);
			this.OnChanged (key, StringTable.AddedReason ());
		}


		/// <summary>
		/// В реестре источника есть указанная сущность?
		/// </summary>
		public bool ContainsEntry (object key)
		{
			return this.Dictionary.Contains (key);
		}


		/// <summary>
		/// Удаление сущности из реестра источника.
		/// </summary>
		public void RemoveEntry (object key)
		{
			// Removing a missing key does not throw, and the removal event is still raised.
			this.Dictionary.Remove (key);
			this.OnChanged (key, StringTable.RemovedReason ());
		}


		#region Обработчики собственных событий

		private void OnChanged (object source, string reason)
		{
			// Nothing is raised when there are no subscribers. Handlers receive this dictionary as
			// sender.
			if (this.changed != null)
			{
				// Вызвать обработчик
				this.changed ( this, new ChangeEventArgs (source, reason));
			}
		}

		#endregion


		private SectionHandler changed;

	}

	#endregion

}
