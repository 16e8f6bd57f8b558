/*
 * Reads the items of one named enum from a 1C server into a list supplied by the caller. Import
 * loads the enum's metadata and walks its items by index. For each item it copies the description,
 * identifier and presentation into a new EnumItem, appends it to the list, logs it and raises
 * AppendEnumItem. Interrupt is checked at the start, after the metadata load and after each item,
 * so setting it ends the run with the items read so far still in the list.
 */
using System;
using System.Collections;
using GALRIRIX.Interop.Application1C.Interfaces;
using GALRIRIX.Interop.Application1C.Interfaces.MetadataInterfaces;
using GALRIRIX.Interop.Application1C.Objects;
using GALRIRIX.Interop.Application1C.Objects.MetadataObject;
using log4net; 

namespace GALRIRIX.Interop.Application1C.Import.Enum
{
	/// <summary>
	/// Summary description for EnumImportFrom1C.
	/// </summary>
	public class EnumImportFrom1C:ITaskImport1C
	{
		/// <summary>
		/// Shared with the caller and only ever appended to here, so a second Import call adds its
		/// items after the ones already present.
		/// </summary>
		private IList					_EnumItemsList;
		private string					_EnumIdentifier;

		private bool					_Interrup;

		private ILog					_log;

		public event AppendEnumItem AppendEnumItem;
		public event EventHandler BeginEnumItem;
		public event EventHandler EndEnumItem;

		protected EnumImportFrom1C()
		{
			_log = LogManager.GetLogger(typeof (EnumImportFrom1C));
		}

		/// <summary>
		/// Keeps the caller's list reference, so the caller sees each item as soon as it is added.
		/// </summary>
		public EnumImportFrom1C(ref IList EnumItemsList, string EnumIdentifier): this()
		{
			this._EnumItemsList = EnumItemsList;
			this._EnumIdentifier = EnumIdentifier;
		}

		public string EnumIdentifier
		{
			get
			{
				return _EnumIdentifier;
			}
			set
			{
				if (value == null)
					throw new NullReferenceException("EnumIdentifier is null");

				_EnumIdentifier = value;
			}
		}

		#region Impliment ITaskImport1C

		public string NameTask
		{
			get { return "Import Enum from 1C application";}
		}

		public void Import(IServer1C Server1C)
		{
			_log.Info("Begin import enum from 1C, enum name " + _EnumIdentifier);

			if (Interrupt) return;

			IMetadata MetadataServer1C = Server1C.CreateMetadata();

			IMetadataEnum MetadataEnum = 
				new MetadataEnum(Server1C);
			EnumItem item;
			IMetadataItemEnum MetadataItemEnum = 
				new MetadataItemEnum(Server1C);

			((IUpdate)MetadataEnum).Update(MetadataServer1C.GetMetadataEnum(_EnumIdentifier));		

			// This check comes after the metadata lookup, so an interrupt raised during the lookup
			// stops the run before any item is read.
			if (Interrupt) return;
		
			// Item indexes are one-based, so the loop runs from 1 up to and including Count(): for a
			// count of 5, indexes 1 to 5 are read.
			double count = MetadataEnum.Count();
			for(int i=1; i<= count; i++)
			{
				((IUpdate)MetadataItemEnum).Update(MetadataEnum.ItemList(i));
				
				item = new EnumItem();
				item.Description = MetadataItemEnum.Description();
				item.Identifier = MetadataItemEnum.Identifier();
				item.Present = MetadataItemEnum.Present();

				// The item is added before the event is raised, so handlers already find it in the
				// list.
				this.AddItem(item);
				this.OnAppendEnumItem(item);
				
				if (Interrupt) return;
			}

			_log.Info("End import enum from 1C, enum name " + _EnumIdentifier);
		}


		/// <summary>
		/// Virtual so a subclass can change where items go; the log line reports the list size
		/// after the add, for example Count 3 for the third item.
		/// </summary>
		protected virtual void AddItem(IEnumItem item)
		{
			_EnumItemsList.Add(item);
			_log.InfoFormat("Add {0} Count {1}", item.Present, _EnumItemsList.Count);
		}


		public bool Interrupt
		{
			get
			{
				return _Interrup;
			}
			set
			{
				_Interrup = value;
			}
		}

		#endregion

		protected virtual void OnAppendEnumItem(IEnumItem item)
		{
			if (this.AppendEnumItem != null)
				this.AppendEnumItem(this, new AppendEnumItemArgs(item));
		}

		protected virtual void OnBeginEnumItem()
		{
			if (BeginEnumItem != null)
				BeginEnumItem(this, EventArgs.Empty);
		}

		protected virtual void OnEndEnumItem()
		{
			if (EndEnumItem != null)
				EndEnumItem(this, EventArgs.Empty);
		}
	}
}
