/*
 * Dialog that shows publication parameters in an HTML page inside a web browser control and
 * exchanges a MassMediaPublicationModel with it as JSON. GetData serializes the current model and
 * GetButtonState reports whether more items follow. OpenNewspapersForm lets the user pick a
 * newspaper, and OkForm replaces the model from the page's JSON and raises OnSaveMassMedia. Reload
 * swaps in the next model and list and navigates again, so one form instance can step through
 * several items.
 */
using Newtonsoft.Json;
using GARTARO.Data.CS.RegisterInfo.Contollers;
using GARTARO.Data.CS.RegisterInfo.Models;
using GARTARO.Data.CS.RegisterInfo.Models.kommersant;
using OBVEVO.WebForms;
using OBVEVO.WebForms.Helpers;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System;

namespace GARTARO.Data.CS.RegisterInfo.Forms
{
	/// <summary>
	/// Форма "Параметры публикации объявлений в СМИ"
	/// </summary>
	[ComVisible(true)]
	public class FormMassMediaPublication : WebBrowserFormBase
	{
		/// <summary>
		/// Page name resolved through PathHelper each time the form loads.
		/// </summary>
		const string _path = "massMediaPublicationProps.index.html";
		MassMediaPublicationModel _model;
		readonly Guid _userId;
		List<RegisterKommersantModel> _list;
		/// <summary>
		/// Value returned by GetButtonState; true when more items follow in the list.
		/// </summary>
		bool _isAddEdit;
		private IContainer components = null;

		/// <summary>
		/// Делегат события "Нажатие на кнопку 'ОК'"
		/// </summary>
		public delegate void SaveMassMediaHandler(object sender, SaveMassMediaArgs args);

		/// <summary>
		/// Событие "Нажатие на кнопку 'ОК'"
		/// </summary>
		public event SaveMassMediaHandler OnSaveMassMedia;

		/// <summary>
		/// Модель для отображения
		/// </summary>
		public MassMediaPublicationModel MassMediaPublicationModel { get { return _model; } }

		/// <summary>
		/// Идентификатор пользователя
		/// </summary>
		public Guid UserId { get { return _userId; } }

		/// <summary>
		/// Конструктор
		/// </summary>
		public FormMassMediaPublication(MassMediaPublicationModel model, Guid userId)
		{
			_userId = userId;
			_model = model;
			_list = null;
			_isAddEdit = false;

			InitializeComponent();
			WebBrowser.ScriptErrorsSuppressed = false;
		}

		/// <summary>
		/// Конструктор
		/// </summary>
		public FormMassMediaPublication(MassMediaPublicationModel model, 
										Guid userId, List<RegisterKommersantModel> list)
		{
			_userId = userId;
			_model = model;
			_list = list;
			// A list with more than one item sets the flag; a list of zero or one item gives
			// false, and a null list throws here.
			_isAddEdit = list.Count > 1;

			InitializeComponent();
			WebBrowser.ScriptErrorsSuppressed = false;
		}

		/// <summary>
		/// Функция для загрузки данных на страницу
		/// </summary>
		/// <returns> JSON - MassMediaPublicationModel </returns>
		public string GetData()
		{
			return JsonConvert.SerializeObject(MassMediaPublicationModel);
		}

		public bool GetButtonState()
		{
			return _isAddEdit;
		}

        /// <summary>
        /// Сохранение параметров публикации
        /// </summary>
        public void OkForm(string jsonPublicationModel, bool isContinues)
		{
			_model = JsonConvert.DeserializeObject<MassMediaPublicationModel>(jsonPublicationModel);
            // The event carries the deserialized model, the continue flag and the current list.
            // With no subscribers only the model is replaced.
            OnSaveMassMedia?.Invoke(this, new SaveMassMediaArgs(_model, isContinues, _list));
        }

        /// <summary>
        /// Открытие формы отображения газет
        /// </summary>
        public string OpenNewspapersForm()
		{
			// This form owns the lookup dialog. Whether or not the user picks a newspaper, the
			// current model is returned as JSON.
			MassMediaPublicationModel model = MassMediaController.OpenNewspapers(MassMediaPublicationModel, this);
			_model = model;
			return JsonConvert.SerializeObject(_model);
		}

		/// <summary>
		/// Перезаполнить данные
		/// </summary>
		public void Reload(MassMediaPublicationModel model, bool hasNext, List<RegisterKommersantModel> list)
		{
			_list = list;
			_model = model;
			_isAddEdit = hasNext;
			// The Load handler is called directly so the page is navigated again and reads the new
			// model.
			FormMassMediaPublication_Load(this, null);
		}

		private void FormMassMediaPublication_Load(object sender, EventArgs e)
		{
			WebBrowser.Navigate(PathHelper.GetPath(_path));
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			SuspendLayout();
			AutoScaleDimensions = new SizeF(96F, 96F);
			AutoScaleMode = AutoScaleMode.Dpi;
			BackColor = Color.White;
			ClientSize = new Size(704, 361);
			Font = new Font("Tahoma", 8.25F, FontStyle.Regular, GraphicsUnit.Point, 204);
			FormBorderStyle = FormBorderStyle.FixedDialog;
			Location = new Point(0, 0);
			MaximizeBox = false;
			MinimizeBox = false;
			Name = "FormMassMediaPublication";
			StartPosition = FormStartPosition.CenterParent;
			Text = "Параметры публикации объявления в СМИ";
			Load += new EventHandler(FormMassMediaPublication_Load);
			ResumeLayout(false);
		}
	}
}
