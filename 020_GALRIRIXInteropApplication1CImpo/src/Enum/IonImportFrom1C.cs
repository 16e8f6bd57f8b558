/*
 * Implements the import-task contract with a fixed task name and an Interrupt flag, and keeps the
 * list and identifier passed to its constructor.
 */
using System;
using System.Collections;
using GALRIRIX.Interop.Application1C;
using GALRIRIX.Interop.Application1C.Interfaces;

namespace GALRIRIX.Interop.Application1C.Import.Enum
{
	/// <summary>
	/// Summary description for IonImportFrom1C.
	/// </summary>
	public class IonImportFrom1C: ITaskImport1C
	{
		private IList _IonList;
		private string _MetadataParam;

		private bool _Interrup;

		/// <summary>
		/// Stores both arguments as given, with no null checks.
		/// </summary>
		public IonImportFrom1C(IList ionList, string identifier)
		{
			this._IonList = ionList;
			this._MetadataParam = identifier;
		}

		#region Impliment ITaskImport1C

		public string NameTask
		{
			get { return "Import ion from 1C application";}
		}

		public void Import(IServer1C Server1C)
		{
			if (Interrupt) return;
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
	}
}
