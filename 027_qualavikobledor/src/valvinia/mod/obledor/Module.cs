/*
 * A COM-visible module that builds an application for opening special accounts from the procedure
 * list supplied by связь_с_LORDATEC, or sends an application read from an existing archive. That
 * property must be set before Owner or the building method is used, since both dereference it. The
 * other interface callbacks have empty bodies.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using valvinia.mod;
using valvinia.mod.obledor.bind_gartaro;
using qualavik.obledor.Documents;
using qualavik.obledor.Helpers;
using qualavik.obledor.Model;
using qualavik.obledor.seed;
using System.Runtime.InteropServices;


namespace valvinia.mod.obledor
{
	[ComVisible(true)]
	public class Module : MarshalByRefObject, IModule, valvinia.mod.IModule
	{
		public valvinia.mod.obledor.bind_gartaro.IМетоды связь_с_LORDATEC { get; set; }
		private System.Windows.Forms.IWin32Window _owner;

		/// <summary>
		/// The window wrapper is cached after the first successful lookup. If GetMainOwner returns
		/// no value, null is returned and the lookup repeats on the next access.
		/// </summary>
		public System.Windows.Forms.IWin32Window Owner
		{
			get
			{
				if (_owner == null)
				{
					var hwnd = связь_с_LORDATEC.GetMainOwner();
					if (hwnd.HasValue) _owner = new qualavik.obledor.Helpers.WindowWrapper(hwnd.Value);
				}
				return _owner;
			}
			internal set { _owner = value; }
		}

		public string Сформировать_заявку_на_открытие_спецсчетов()
		{
			var model = new SpecialAccoutAppModel();
			
			foreach (var proc in связь_с_LORDATEC.Получить_список_процедур())
			{
				var procedureAppModel = ProcedureAppMapper.Fill(null, proc);
				// Every procedure whose raw type is "РД" is marked main, so more than one can be.
				if (procedureAppModel.DebtorProcedure.ProcedureTypeRaw == "РД") 
					procedureAppModel.IsMain = true;
				model.Procedures.Add(procedureAppModel);
			}
			
			model = qualavik.obledor.Forms.FromBuilder.OpenFormDialog<SpecialAccoutAppModel>(model, связь_с_LORDATEC, Owner);
			
			// Sending needs a non-null dialog result, the sending flag set, and a non-empty path.
			// Otherwise only the path, or null, is returned.
			if (model != null && model.WithSending && !String.IsNullOrEmpty(model.ApplicationPath))
			{
				// Each manager is reduced to the first word of FullName and deduplicated, so "A B"
				// and "A C" give one entry, "A".
				string[] managers = model.Procedures
					.Select(p => p.Manager.FullName.Split(' ').FirstOrDefault()).Distinct().ToArray();
				связь_с_LORDATEC?.Отправить_заявку(model.ApplicationPath, managers);
			}
			return model?.ApplicationPath;

		}

		public void Прочитать_архив_и_отправить(string path)
		{
			var managers = SpecialAccountAppGenerator.ReadManagersFromZip(path);
			связь_с_LORDATEC?.Отправить_заявку(path, managers);
		}
		
		public void on_АУ(valvinia.mod.Корневое_событие произошло, valvinia.mod.IАУ с_АУ)
		{
		}
		public void on_Процедура(valvinia.mod.Корневое_событие произошло, valvinia.mod.IПроцедура с_процедурой)
		{
		}
		public void use_db(string connection_string)
		{
		}
		public void актуализировать_процедуры(IEnumerable<IПроцедура> активные_процедуры)
		{
		}
		public void актуализировать_схему_данных(string версия)
		{
		}
		public void выполнить_еженочные_действия()
		{

		}
	}
}
