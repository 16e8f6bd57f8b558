#pragma warning disable CS0109
#pragma warning disable CS0162
namespace OBVEVO.UIBase
{
	using System;
	using System.CodeDom.Compiler;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Linq;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using System.Windows;
	using System.Windows.Automation.Peers;
	using System.Windows.Controls;
	using System.Windows.Controls.Primitives;
	using System.Windows.Ink;
	using System.Windows.Input;
	using System.Windows.Markup;
	using System.Windows.Media.Animation;
	using Microsoft.VisualBasic;
	using Microsoft.VisualBasic.CompilerServices;
	using Dialogs2;
	
	/// <summary>
	/// Компонент для выбора элемента из списка с автоматическим предоставлением возможности поиска по этому списку
	/// </summary>
	[DesignerGenerated()]
	[ComVisible(true)]
	public class UCSelectSearch : System.Windows.Controls.UserControl, System.Windows.Markup.IComponentConnector
	{
		
		#region  Custom Events 
		
		/// <summary>
		/// Событие происходит при выбора элемента из списка.
		/// </summary>
		public event ItemSelectedHandler ItemSelected;
		
		/// <summary>
		/// Событие происходит при выбора элемента из списка мышью.
		/// </summary>
		public event ItemChangedHandler ItemChanged;
		
		/// <summary>
		/// Событие происходит при поиске элемента в списке с помощью ввода.
		/// </summary>
		public event SelectionClearedHandler SelectionCleared;
		#region  Custom Events Delegates 
		
		public delegate void ItemSelectedHandler(System.Data.DataRow row);
		
		public delegate void SelectionClearedHandler();
		
		public delegate void ItemChangedHandler(System.Data.DataRow row);
		#endregion
		
		#endregion
		
		/// <summary>
		/// Конструктор
		/// </summary>
		public UCSelectSearch() : 
				base()
		{
			oItems = new System.Collections.Generic.List<RowDisplayItem>();
			NotChooseItem = false;
			
			//This call is required by the WPF Designer.
			this.InitializeComponent();
		}
		private System.Data.DataSet olDS;
		private string oStrRef;
		private string[] oStrPro;
		private System.Collections.Generic.List<RowDisplayItem> oItems;
		
		/// <summary>
		/// Возвращает выпадающий список
		/// </summary>
		/// <returns></returns>
		public System.Windows.Controls.ComboBox GetSearchBoxValue()
		{
			return this.GetSearchBox();
		}
		private bool NotChooseItem;

		/// <summary>
		/// Максимальный размер выпадающего списка
		/// </summary>
		private double pMaxDropDownHeight;

		private System.Windows.Controls.ComboBox _cbSearch;
		private System.Windows.Controls.TextBox _txtSearch;
		private bool _contentLoaded;
		
		/// <summary>
		/// Настраивает выпадающий список и запускает форму
		/// </summary>
		/// <param name="DS">Дата сет, из которого будет выбиратся значение</param>
		/// <param name="strRef">Название поля с иднетфикатором</param>
		/// <param name="strPro">Массив названий полей для показа</param>
		public void BindData(System.Data.DataSet DS, string strRef, string[] strPro)
		{
			olDS = DS;
			oStrRef = strRef;
			oStrPro = strPro;
			FillCBoxSearch();
		}
		
		/// <summary>
		/// Устанавливает текст для выпадающего списка
		/// </summary>
		/// <param name="str">Текст для показа в комбобоксе</param>
		public void SelectByText(string str)
		{
			GetSearchBox().Text = str;
			foreach (RowDisplayItem it in GetSearchBox().Items)
			{
				if (string.CompareOrdinal(GetSearchBox().Text, it.ToString()) == 0)
				{
					GetSearchBox().SelectedItem = it;
					GetSearchBox().IsDropDownOpen = false;
					break;
				}
			}
		}
		
		/// <summary>
		/// Заполняет выпадающий список
		/// </summary>
		private void FillCBoxSearch()
		{
			GetSearchBox().Items.Clear();
			oItems.Clear();
			System.Data.DataView vw = olDS.Tables[0].DefaultView;
			vw.Sort = oStrPro[0] + Constants.vbCrLf;
			foreach (System.Data.DataRowView rw in vw)
			{
				AddItemRow(rw.Row);
			}
			
			GetSearchBox().Focus();
			if (!String.IsNullOrEmpty(GetSearchBox().Text))
			{
				cbTextUpdate();
			}

			pMaxDropDownHeight = GetSearchBox().MaxDropDownHeight;
		}
		
		/// <summary>
		/// Добавляет строку в комбобокс
		/// </summary>
		/// <param name="row">Строка пользователя</param>
		private void AddItemRow(System.Data.DataRow row)
		{
			oItems.Add(new RowDisplayItem(row, oStrPro, oStrRef));
			GetSearchBox().Items.Add(new RowDisplayItem(row, oStrPro, oStrRef));
		}
		
		/// <summary>
		/// Обрабатывает ввод текста в комбобокс. Фильтрование значений.
		/// </summary>
		private void ReloadItems()
		{
			string txt = Strings.Trim(GetSearchTextBox().Text.ToLower());
			
			foreach (RowDisplayItem item in GetSearchBox().Items.Cast<object>().ToList().Select(a => (RowDisplayItem)a).ToList())
			{
				if (!item.ToString().ToLower().Contains(txt))
				{
					GetSearchBox().Items.Remove(item);
				}
			}
			
			foreach (RowDisplayItem row in oItems)
			{
				var removed = true;
				foreach (RowDisplayItem item in GetSearchBox().Items)
				{
					if (string.CompareOrdinal(item.ToString(), row.ToString()) == 0)
					{
						removed = false;
						break;
					}
				}
				if (row.ToString().ToLower().Contains(txt))
				{
					if (removed)
					{
						GetSearchBox().Items.Add(row);
					}
				}
			}
		}
		
		/// <summary>
		/// Обрабатывает ввод в окно поиска
		/// </summary>
		/// <param name="sender">Вызывающий объект</param>
		/// <param name="e">Параметры события</param>
		private void cbSearch_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
		{
			cbTextUpdate();
		}

		/// <summary>
		/// Обрабатывает события при обновлении названия искомого элемента
		/// </summary>
		private void cbTextUpdate()
		{
			// Сбросить, если введенный текст не соответствует выбранному
			if (GetSearchBox().SelectedItem != null)
			{
				if (string.CompareOrdinal(GetSearchBox().SelectedItem.ToString(), GetSearchTextBox().Text) != 0)
				{
					GetSearchBox().SelectedIndex = -1;
				}
			}
			// Обновить, если не выбран ни один элемент
			if (GetSearchBox().SelectedItem == null)
			{
				ReloadItems();
				if (SelectionCleared != null)
				{
					SelectionCleared();
				}
			}

			if (GetSearchBox().Items.Count == 0)
			{
				GetSearchBox().MaxDropDownHeight = GetSearchBox().ActualHeight;
			}
			else
			{
				GetSearchBox().MaxDropDownHeight = pMaxDropDownHeight;
				if (!GetSearchBox().IsDropDownOpen)
				{
					GetSearchBox().IsDropDownOpen = true;
				}
			}

			// Перевести курсор в конец введенного текста
			TextBox txtBox = GetSearchBox().Template.FindName("PART_EditableTextBox", GetSearchBox()) as TextBox;
			if ((txtBox != null))
			{
				txtBox.Focus();
				txtBox.SelectionStart = txtBox.Text.Length;
			}
		}
		
		/// <summary>
		/// Обрабатывает нажатие на область текста для открытия выпадающего
		/// </summary>
		/// <param name="sender">Вызывающий объект</param>
		/// <param name="e">Параметры события</param>
		private void cbSearch_Click(object sender, System.Windows.RoutedEventArgs e)
		{
			if (NotChooseItem == false)
			{
				GetSearchBox().IsDropDownOpen = false;
			}
			else
			{
				GetSearchBox().IsDropDownOpen = true;
			}
		}
		
		/// <summary>
		/// Обрабатывает нажатие мыши на выпадающий список
		/// </summary>
		/// <param name="sender">Вызывающий объект</param>
		/// <param name="e">Параметры события</param>
		private void cbSearch_PreviewMouseDown(object sender, System.Windows.Input.MouseButtonEventArgs e)
		{
			if (GetSearchBox().IsDropDownOpen == false & GetSearchBox().Items.Count > 0)
			{
				GetSearchBox().IsDropDownOpen = true;
				NotChooseItem = true;
			}
			else
			{
				NotChooseItem = false;
			}
		}
		
		/// <summary>
		/// Выделяет элемент в комбобоксе
		/// </summary>
		/// <param name="ID">Идентификатор выделяемого элемента</param>
		public void SelectById(System.Guid ID)
		{
			var item = GetSearchBox().Items.Cast<RowDisplayItem>().FirstOrDefault(a => ((a.GetRow()[oStrRef] == null || a.GetRow()[oStrRef] is System.DBNull) ? System.Guid.Empty : (System.Guid) a.GetRow()[oStrRef]) == ID);
			if (Information.TypeName(item) != "Nothing")
			{
				GetSearchBox().SelectedItem = item;
				GetSearchBox().IsDropDownOpen = false;
			}
		}
		
		/// <summary>
		/// Обрабатывает событие выбора элемента
		/// </summary>
		/// <param name="sender">Вызывающий объект</param>
		/// <param name="e">Параметры события</param>
		private void cbSearch_DropDownClosed(object sender, System.EventArgs e)
		{
			if (GetSearchBox().SelectedItem != null)
			{
				if (ItemChanged != null)
				{
					ItemChanged((((RowDisplayItem)GetSearchBox().SelectedItem).GetRow()));
				}
				if (ItemSelected != null)
				{
					ItemSelected((((RowDisplayItem)GetSearchBox().SelectedItem).GetRow()));
				}
			}
		}

		internal virtual System.Windows.Controls.ComboBox GetSearchBox()
		{
			return _cbSearch;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetSearchBox(System.Windows.Controls.ComboBox value)
		{
			System.Windows.Input.MouseButtonEventHandler mouseDown = this.cbSearch_PreviewMouseDown;
			System.EventHandler dropDownClosed = this.cbSearch_DropDownClosed;
			if (this._cbSearch != null)
			{
				this._cbSearch.PreviewMouseDown -= mouseDown;
				this._cbSearch.DropDownClosed -= dropDownClosed;
			}
			this._cbSearch = value;
			if (this._cbSearch != null)
			{
				this._cbSearch.PreviewMouseDown += mouseDown;
				this._cbSearch.DropDownClosed += dropDownClosed;
			}
		}

		internal virtual System.Windows.Controls.TextBox GetSearchTextBox()
		{
			return _txtSearch;
		}

		[MethodImpl(MethodImplOptions.Synchronized)]
		internal virtual void SetSearchTextBox(System.Windows.Controls.TextBox value)
		{
			this._txtSearch = value;
		}
		
		/// <summary>
		/// InitializeComponent
		/// </summary>
		[System.Diagnostics.DebuggerNonUserCode()]
		[System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0")]
		public void InitializeComponent()
		{
			if (_contentLoaded)
			{
				return;
			}
			_contentLoaded = true;
			System.Uri resourceLocater = new System.Uri("/GALRIRIX.CRV.UIBase;component/searchbox/ucselectsearch.xaml", System.UriKind.Relative);
			System.Windows.Application.LoadComponent(this, resourceLocater);
		}
		
		[System.Diagnostics.DebuggerNonUserCode()]
		[System.CodeDom.Compiler.GeneratedCodeAttribute("PresentationBuildTasks", "4.0.0.0"), System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never)]
		public void Connect(int connectionId, object target)
		{
			if ((connectionId == 1))
			{
				this.SetSearchBox((System.Windows.Controls.ComboBox) (target));
				this.GetSearchBox().AddHandler(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, new System.Windows.RoutedEventHandler(this.cbSearch_Click));
				return;
			}
			if ((connectionId == 2))
			{
				this.SetSearchTextBox((System.Windows.Controls.TextBox) (target));
				//Обрабатывает событие ввода текста в текст бокс
				this.GetSearchTextBox().TextChanged += new System.Windows.Controls.TextChangedEventHandler(this.cbSearch_TextChanged);
				return;
			}
			this._contentLoaded = true;
		}
	}
}
