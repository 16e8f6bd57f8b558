using App.Resources;
using OBVEVO.Domain.FA;
namespace Persistence
{
	partial class ProcedureEditDialog
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label labelКоличествоСредств;
		private System.Windows.Forms.Label labelВосстановимоБанкротство;
		private System.Windows.Forms.ComboBox comboBoxСредства;
		private System.Windows.Forms.Label labelХодатайствоватьОСоответствующемОпределении;
		private System.Windows.Forms.ComboBox comboBoxВосстановить;
		private System.Windows.Forms.Label labelСведенияПолучены;
		private System.Windows.Forms.ComboBox comboBoxХодатайствовать;
		private System.Windows.Forms.Label labelИсточник;
		private System.Windows.Forms.ComboBox comboBoxИсточник;
		private System.Windows.Forms.TextBox textBoxДругойИсточник;
		private System.Windows.Forms.Button buttonОчистить;
		private System.Windows.Forms.Button buttonОК;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.ErrorProvider errorProvider;
		internal static readonly ComboItem<Средств>[] meanItems = new ComboItem<Средств>[] { new ComboItem<Средств>(Средств.Неопределено, StringTable.FundsUnspecified()), new ComboItem<Средств>(Средств.Достаточно, StringTable.FundsSufficient()), new ComboItem<Средств>(Средств.Недостаточно, StringTable.FundsInsufficient()) };
		internal static readonly ComboItem<Восстановить>[] recoveryItems = new ComboItem<Восстановить>[] { new ComboItem<Восстановить>(Восстановить.Неопределено, StringTable.RecoveryUnspecified()), new ComboItem<Восстановить>(Восстановить.Возможно, StringTable.RecoveryPossible()), new ComboItem<Восстановить>(Восстановить.Невозможно, StringTable.RecoveryImpossible()) };
		internal static readonly ComboItem<Источник>[] sourceItems = new ComboItem<Источник>[] { new ComboItem<Источник>(Источник.Неопределено, StringTable.SourceUnspecified()), new ComboItem<Источник>(Источник.Средства_должника, StringTable.SourceDebtorFunds()), new ComboItem<Источник>(Источник.Не_средства_должника, StringTable.SourceNotDebtorFunds()) };
		internal static readonly ProcedureComboItem[] petitionItems = new ProcedureComboItem[] { new ProcedureComboItem(Ходатайствовать.Неопределено, Тип_процедуры.Неопределено, StringTable.PetitionUnspecified()), new ProcedureComboItem(Ходатайствовать.Нет, Тип_процедуры.Неопределено, StringTable.PetitionNo()), new ProcedureComboItem(Ходатайствовать.О_продлении_текущей_процедуры, Тип_процедуры.Неопределено, StringTable.PetitionExtend()), new ProcedureComboItem(Ходатайствовать.О_завершении_процедуры, Тип_процедуры.Неопределено, StringTable.PetitionComplete()), new ProcedureComboItem(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.Н, StringTable.PetitionToObservation()), new ProcedureComboItem(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.КП, StringTable.PetitionToBankruptcyProceedings()), new ProcedureComboItem(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.РД, StringTable.PetitionToDebtRestructuring()), new ProcedureComboItem(Ходатайствовать.О_переходе_к_процедуре, Тип_процедуры.РИ, StringTable.PetitionToAssetSale()) };
		public class ComboItem<T>
		{
			public override string ToString()
			{
				return Text;
			}

			internal ComboItem(T value, string text)
			{
				this.Value = value;
				this.Text = text;
			}

			internal T Value;

			internal string Text;
		}

		public class ProcedureComboItem : ComboItem<Ходатайствовать>
		{
			internal ProcedureComboItem(Ходатайствовать value, Тип_процедуры procedureType, string text) : base(value, text)
			{
				this.ProcedureType = procedureType;
			}

			internal Тип_процедуры ProcedureType;
		}
	}
}
