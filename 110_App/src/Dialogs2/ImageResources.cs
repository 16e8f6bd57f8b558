/*
 * Keeps a catalogue of image file names as public string constants, plus two static loaders that
 * turn such a name into an image. LoadIcon hands the name, together with the ImageResources type,
 * to AmaCore.ImageFactory.LoadEmbeddedImage and returns the System.Drawing image it yields.
 * LoadBitmapImage builds on LoadIcon and re-encodes that image as PNG into a WPF BitmapImage. No
 * state is kept between calls, so a caller that paints often, such as SortableHeaderCell, holds
 * its own copy of a loaded image.
 */
using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;
using System.Windows.Media.Imaging;

namespace Dialogs2
{
	/// <summary>
	/// Marked visible to COM; the class has no instance members besides its constructor, so
	/// everything useful here is reached through the static loaders and the constants from managed
	/// code.
	/// </summary>
	[ComVisible(true)]
	public class ImageResources
	{
		/// <summary>
		/// Each constant holds a complete file name with its extension, .png or .gif, ready to be
		/// passed as name to LoadIcon or LoadBitmapImage. Because these are const, the compiler
		/// copies their values into every assembly that references them, so changing a value means
		/// rebuilding those callers as well.
		/// </summary>
		public const string SaveToIcon = "SaveTo.png";

		/// <summary>
		/// The .gif names go through the same loaders as the .png ones; LoadBitmapImage re-encodes
		/// whichever format comes back as PNG, so callers of that method need not care which
		/// extension a constant carries.
		/// </summary>
		public const string SortIcon = "sort.gif";

		public const string NewIcon = "new.gif";

		public const string EditIcon = "edit.gif";

		public const string DeleteIcon = "del.gif";

		public const string BlockIcon = "block.gif";

		public const string RefreshIcon = "refresh.gif";

		public const string GroupingIcon = "grouping.png";

		public const string ExcelListIcon = "excel-list.png";

		public const string WordDocIcon = "Doc-Word.png";

		/// <summary>
		/// Holds the same file name as WordDocIcon, so both constants load the identical image.
		/// </summary>
		public const string WordDocIconAlt = "Doc-Word.png";

		public const string WordDocGreyIcon = "Doc-Word-Grey.png";

		public const string ExcelDocIcon = "Doc-Excel.png";

		public const string ExcelImportIcon = "excel-import.png";

		public const string LinkBreakIcon = "Link-Break.png";

		public const string FileDownloadIcon = "file-D.gif";

		public const string FileFolderIcon = "file-F.gif";

		public const string UpdateStatusIcon = "updatestatus.png";

		public const string FilterIcon = "filter.gif";

		public const string PrintIcon = "print.png";

		public const string RegistryIcon = "regestry.gif";

		public const string CreditorListIcon = "creditor-list.png";

		public const string ClaimListIcon = "claim-list.png";

		public const string CreditorAssemblyIcon = "creditorassembly.gif";

		public const string MoveIcon = "Move.png";

		/// <summary>
		/// Several names come in families that differ only by a Hover, On or Inactive ending, for
		/// example MoveIcon and MoveHoverIcon. The pairing exists only in the file names; nothing
		/// in this class switches between the variants.
		/// </summary>
		public const string MoveHoverIcon = "MoveHover.png";

		public const string ActiveInactiveIcon = "active-inactive.gif";

		public const string ShowArchiveIcon = "showarchive.gif";

		public const string ActiveIcon = "active.gif";

		public const string LetterIcon = "letter.gif";

		public const string FinancialAnalysisFillIcon = "finanaliz_fill.gif";

		public const string IncomeIcon = "income.gif";

		public const string OutcomeIcon = "outcome.gif";

		public const string OutcomePlusIcon = "outcome+.gif";

		public const string DocsIcon = "docs.gif";

		public const string OrderIcon = "order.gif";

		public const string OtherIcon = "other.gif";

		public const string SplitIcon = "split.gif";

		public const string KmIcon = "km.gif";

		public const string DeptIcon = "dept.gif";

		public const string ThirdPartyIcon = "third.gif";

		public const string OpenIcon = "open.gif";

		public const string CopyToIcon = "CopyTo.png";

		public const string UserIcon = "user.png";

		public const string DownIcon = "down.gif";

		public const string UpIcon = "up.gif";

		public const string ExchangeUserIcon = "exchange_user.png";

		public const string BindToDebtorIcon = "bind_to_deptor.png";

		public const string BriefcaseIcon = "briefcase.png";

		public const string CalcIcon = "ico_calc.png";

		public const string CalcHoverIcon = "ico_calc_hover.png";

		public const string PinDocIcon = "pin_doc.png";

		public const string PinDocActiveIcon = "pin_doc_active.png";

		public const string PinAutoIcon = "pin_auto.png";

		public const string PinAutoActiveIcon = "pin_auto_active.png";

		public const string LawIcon = "zakon.png";

		public const string LawHoverIcon = "zakon_hover.png";

		public const string FolderOpenIcon = "folder_open.gif";

		public const string CurrentProcedureIcon = "current_procedure.png";

		public const string NewActionIcon = "new_action.png";

		public const string NewProcedureIcon = "new_procedure.png";

		public const string NewClaimIcon = "new_claim.png";

		public const string PropertyProcedureIcon = "property_procedure.png";

		public const string PropertyActionIcon = "property_action.png";

		public const string ChangeTaskIcon = "changetask.png";

		public const string ControlSearchIcon = "control_search.png";

		public const string SearchLookupHoverIcon = "button_search_in_lookup_hover.png";

		public const string SearchLookupOnIcon = "button_search_in_lookup_on.png";

		public const string SearchZoomIcon = "search_zoom.png";

		public const string CloneIcon = "clone.png";

		public const string CloneTemplateIcon = "clone_template.png";

		public const string ClaimDistributeIcon = "claim-distribute.png";

		public const string CreditorCardIcon = "creditor_card.png";

		public const string BuilderIcon = "builder.png";

		public const string BuildersListIcon = "builders_list.png";

		public const string BuilderAssemblyIcon = "builderassembly.png";

		public const string CopyRepresentativesIcon = "copy_representatives.png";

		public const string CopyConstructionParticipantsIcon = "copy_construction_participants.png";

		public const string CopyOperationIcon = "copy_operation.png";

		public const string GroupCollapseIcon = "group_collapse.png";

		public const string GroupExpandIcon = "group_expand.png";

		public const string CheckboxCheckedIcon = "checkbox_checked.png";

		public const string CheckboxUncheckedIcon = "checkbox_unchecked.png";

		public const string CalendarIcon = "calendar.png";

		public const string SortingAscIcon = "SortingAsc.png";

		public const string SortingDescIcon = "SortingDesc.png";

		public const string NewItemIcon = "new_item.png";

		/// <summary>
		/// The p_ prefix is simply part of the file name and is passed on unchanged; the loaders
		/// neither add nor strip it.
		/// </summary>
		public const string ProcedurePanelIcon = "p_procedure.png";

		public const string FinancialAnalysisPanelIcon = "p_finanaliz.png";

		public const string DocflowPanelIcon = "p_docflow.png";

		public const string AccountingPanelIcon = "p_accounting.png";

		/// <summary>
		/// Holds the same file name as AccountingPanelIcon, so both constants load the identical
		/// image.
		/// </summary>
		public const string AccountingPanelIconAlt = "p_accounting.png";

		public const string MassPanelIcon = "p_massa.png";

		public const string ContactPanelIcon = "p_contact.png";

		public const string CreditorPanelIcon = "p_creditor.png";

		public const string RegistryPanelIcon = "p_registry.png";

		public const string ActionPanelIcon = "p_action.png";

		public const string AnalyticsPanelIcon = "p_analytics.png";

		public const string InfoHoverIcon = "InfoHover2.png";

		public const string InfoIcon = "Info2.png";

		public const string DeleteHoverIcon = "DeleteHover.png";

		public const string PreviewIcon = "preview.png";

		public const string EditPngIcon = "edit.png";

		public const string EditHoverIcon = "editHover.png";

		public const string DoneIcon = "Done.png";

		public const string DoneHoverIcon = "DoneHover.png";

		public const string DeleteRedIcon = "DeleteRed.png";

		public const string DeleteRedHoverIcon = "DeleteRedHover.png";

		public const string OpenDocIcon = "OpenDoc.png";

		public const string OpenDocHoverIcon = "OpenDocHover.png";

		public const string CloseIcon = "CloseIcon.png";

		public const string MinimizeIcon = "MinimizeIcon.png";

		public const string ExpandIcon = "ExpandIcon.png";

		public const string UnpinIcon = "UnpinIcon.png";

		public const string PinIcon = "PinIcon.png";

		public const string AuthIcon = "AuthIcon.png";

		/// <summary>
		/// Names starting with T, like this one, are complete file names too; no prefix handling
		/// exists anywhere in this class.
		/// </summary>
		public const string AddElement2Icon = "TAddElement2.png";

		public const string PathIcon = "a_path.png";

		public const string DbIcon = "a_db.png";

		public const string Registry1Icon = "a_reg1.png";

		public const string Registry2Icon = "a_reg2.png";

		public const string UserManIcon = "user_man.png";

		public const string UserWomanIcon = "user_woman.png";

		public const string ScalesIcon = "TScales.png";

		public const string ArchiveIcon = "archive.png";

		public const string DeletedIcon = "deleted.png";

		public const string StoppedIcon = "stoped.png";

		public const string CheckIcon = "check.png";

		public const string MovedIcon = "moved.png";

		public const string LinkedIcon = "linked.png";

		public const string RejectIcon = "otkaz.png";

		public const string AttachedIcon = "attached.png";

		public const string AddButtonIcon = "TAddButton.png";

		public const string AddButtonHoverIcon = "TAddButtonHover.png";

		public const string AddButtonInactiveIcon = "TAddButtonInactive.png";

		public const string AddButtonOnIcon = "TAddButtonOn.png";

		public const string DownArrowSmallIcon = "TDownArrowSmall.png";

		public const string ClipIcon = "TClip.png";

		public const string ConnectIcon = "TConnect.png";

		public const string DeleteToolIcon = "TDelete.png";

		public const string CloneToolIcon = "TClone.png";

		public const string EditTableIcon = "TEditTable.png";

		public const string ExportExcelIcon = "TExportExcel.png";

		public const string ExportWordIcon = "TExportWord.png";

		public const string PrintEnvelopeIcon = "TPrintEnvelope.png";

		public const string OpenInfoIcon = "TOpenInfo.png";

		public const string CopyIcon = "TCopy.png";

		public const string BalanceIcon = "TBalance.png";

		public const string AddElementIcon = "TAddElement.png";

		public const string DeleteGroupIcon = "TDeleteGroup.png";

		public const string BudgetIcon = "TBudget.png";

		public const string MailOutRegistryIcon = "TMailOutRegistry.png";

		public const string MailRegistryIcon = "TMailRegistryIcon.png";

		public const string DeleteTwoIcon = "TDelete2.png";

		public const string PrintToolIcon = "TPrint.png";

		public const string PrintTwoIcon = "TPrint2.png";

		public const string AddPersonIcon = "TAddHuman.gif";

		public const string DeletePersonIcon = "TDeleteHuman.gif";

		public const string ToolFilterIcon = "TFilter.gif";

		public const string FireIcon = "TFire.gif";

		public const string RefreshPersonIcon = "TRefreshHuman.gif";

		public const string ExcelToolIcon = "TExcel.gif";

		public const string OpenFolderIcon = "TOpenFolder.png";

		public const string OpenFolderTwoIcon = "TOpenFolder2.png";

		public const string FormButtonIcon = "FormButton.png";

		public const string FormButtonHoverIcon = "FormButtonHover.png";

		public const string FormButtonOnIcon = "FormButtonOn.png";

		public const string FormRedButtonIcon = "FormRedButton.png";

		public const string FormRedButtonHoverIcon = "FormRedButtonHover.png";

		public const string FormRedButtonOnIcon = "FormRedButtonOn.png";

		public const string SuccessIcon = "Success.png";

		public const string ProcessingIcon = "Processing.png";

		public const string NotFoundIcon = "NotFound.png";

		public const string LoadBarIcon = "LoadBar.gif";

		public const string LoadBarMiniIcon = "LoadBarMini.gif";

		public const string AnalyticsIcon = "analytics.png";

		public const string RealExpenseIcon = "RealExpense.png";

		public const string EgrulBarcode1Icon = "egrul_barcode_1.png";

		public const string EgrulBarcode2Icon = "egrul_barcode_2.png";

		/// <summary>
		/// Differs from EgrulBarcode2Icon only by the -2 suffix in its file name, so the two
		/// constants name distinct files.
		/// </summary>
		public const string EgrulBarcode2AltIcon = "egrul_barcode_2-2.png";

		public const string EgrulBarcode3Icon = "egrul_barcode_3.png";

		public const string EgrulBarcode4Icon = "egrul_barcode_4.png";

		public const string EgrulBarcode5Icon = "egrul_barcode_5.png";

		public const string EgrulBarcode6Icon = "egrul_barcode_6.png";

		public const string EgrulBarcode7Icon = "egrul_barcode_7.png";

		public const string ExcelOkIcon = "excel_ok_icon.png";

		public const string ExcelErrorIcon = "excel_error_icon.png";

		/// <summary>
		/// The form-admin-img- names share endings with the shorter a_ names above (path, db, reg1,
		/// reg2), but each constant names its own separate file.
		/// </summary>
		public const string AdminBottomImage = "form-admin-img-bottom.png";

		public const string AdminRefreshImage = "form-admin-img-refresh.png";

		public const string AdminStickImage = "form-admin-img-stick.png";

		public const string AdminAuthorizationImage = "form-admin-img-authorization.png";

		public const string AdminDbImage = "form-admin-img-db.png";

		public const string AdminPathImage = "form-admin-img-path.png";

		public const string AdminRegistry1Image = "form-admin-img-reg1.png";

		public const string AdminRegistry2Image = "form-admin-img-reg2.png";

		public const string HelpIcon = "help_icon.png";

		public const string CopyFileIcon = "copy_icon.png";

		public const string CopyRedIcon = "copy_icon_red.png";

		public const string MonitoringProceduresIcon = "monitoring_procedures.png";

		public const string MonitoringProceduresHoverIcon = "monitoring_procedures_hover.png";

		/// <summary>
		/// Public parameterless constructor; LoadIcon creates a throwaway instance of the class
		/// only to obtain its type.
		/// </summary>
		public ImageResources()
		{
		}

		/// <summary>
		/// A fresh instance is created on every call, and since it is exactly ImageResources, its
		/// GetType() result equals typeof(ImageResources). Nothing is cached, so each call returns
		/// whatever image the factory produces for that name.
		/// </summary>
		public static Image LoadIcon(string name)
		{
			return AmaCore.ImageFactory.LoadEmbeddedImage(new ImageResources().GetType(), name);
		}

		/// <summary>
		/// Produces a WPF BitmapImage from the same source as LoadIcon by round-tripping the image
		/// through PNG bytes held in memory.
		/// </summary>
		public static BitmapImage LoadBitmapImage(string name)
		{
			BitmapImage bitmapImage = new BitmapImage();
			// StreamSource may only be assigned between BeginInit and EndInit; EndInit is where
			// the BitmapImage takes up its source and finishes initialising.
			bitmapImage.BeginInit();
			Stream stream = new MemoryStream();
			// Whatever format the stored image had, GIF included, is written out as PNG, so the
			// WPF decoder always receives a single, known format.
			ImageResources.LoadIcon(name).Save(stream, System.Drawing.Imaging.ImageFormat.Png);
			// Save leaves the stream position at the end of the written bytes; without rewinding,
			// the BitmapImage would start reading at the end and find no image data.
			stream.Seek(0L, SeekOrigin.Begin);
			// The MemoryStream is handed to the BitmapImage as its source and is left open here.
			bitmapImage.StreamSource = stream;
			bitmapImage.EndInit();
			return bitmapImage;
		}
	}
}
