''' <summary>
''' Icon file names and helpers for loading them
''' </summary>
Public Class IconList

    ''' <summary>
    ''' Each value is a bare file name with its extension, and that string is handed through
    ''' GetImage to the resource loader unchanged. Extensions vary between .gif and .png, and letter
    ''' case varies from icon to icon, so a value has to match the embedded image exactly as the
    ''' loader expects. Some members, such as this one and PropertyAction, are declared without "As
    ''' String".
    ''' </summary>
    Public Const SaveTo = "SaveTo.png"
    Public Const Sort As String = "sort.gif"
    Public Const NewObject As String = "new.gif"
    Public Const EditObject As String = "edit.gif"
    Public Const DelObject As String = "del.gif"
    Public Const Block As String = "block.gif"
    Public Const Refresh As String = "refresh.gif"

    Public Const Grouping As String = "grouping.png"

    Public Const Excel As String = "excel-list.png"
    ''' <summary>
    ''' Word and DocWord hold the same file name, so both load the same image. Because they are
    ''' separate constants, editing one leaves the other unchanged.
    ''' </summary>
    Public Const Word As String = "Doc-Word.png"
    Public Const DocWord As String = "Doc-Word.png"
    Public Const DocWordGrey As String = "Doc-Word-Grey.png"
    Public Const DocExcel As String = "Doc-Excel.png"
    Public Const ExcelImport As String = "excel-import.png"
    Public Const Link_Break As String = "Link-Break.png"

    Public Const FileFind As String = "file-D.gif"
    Public Const FileDelete As String = "file-F.gif"

    Public Const UpdateStatus As String = "updatestatus.png"
    Public Const Filters As String = "filter.gif"

    Public Const Print As String = "print.png"

    Public Const Registry As String = "regestry.gif"
    Public Const CreditorList As String = "creditor-list.png"
    Public Const ClaimList As String = "claim-list.png"
    Public Const CreditorAssembly As String = "creditorassembly.gif"
    ''' <summary>
    ''' Several icons come as pairs, a base file and a "Hover" file, with the second file name
    ''' ending in "Hover" or "_hover". Each file is a separate resource and is looked up on its own.
    ''' </summary>
    Public Const ProcedureMove As String = "Move.png"
    Public Const ProcedureMoveHover As String = "MoveHover.png"
    Public Const ProcedureClose As String = "active-inactive.gif"
    Public Const ProcedureShowClosed As String = "showarchive.gif"

    Public Const ActionDoneChange As String = "active.gif"

    Public Const PrintEnvelope As String = "letter.gif"

    Public Const FAData As String = "finanaliz_fill.gif"

    Public Const MailIn As String = "income.gif"
    Public Const MailOut As String = "outcome.gif"

    Public Const MailRegistry As String = "outcome+.gif"

    Public Const MailAgreement As String = "docs.gif"
    Public Const MailOrder As String = "order.gif"
    Public Const MailOther As String = "other.gif"

    Public Const Split As String = "split.gif"
    Public Const Massa As String = "km.gif"
    Public Const DebtorDebt As String = "dept.gif"
    Public Const DebtorProperty As String = "third.gif"
    Public Const Accounts As String = "open.gif"
    Public Const CopyTo As String = "CopyTo.png"
    Public Const User As String = "user.png"

    Public Const Down As String = "down.gif"
    Public Const Up As String = "up.gif"
    Public Const Change As String = "exchange_user.png"

    Public Const Bind_to_deptor As String = "bind_to_deptor.png"
    Public Const Briefcase As String = "briefcase.png"
    Public Const Calculator As String = "ico_calc.png"
    Public Const CalculatorHover As String = "ico_calc_hover.png"
    Public Const Pin_doc As String = "pin_doc.png"
    Public Const Pin_doc_active As String = "pin_doc_active.png"
    Public Const Pin_auto As String = "pin_auto.png"
    Public Const Pin_auto_active As String = "pin_auto_active.png"
    Public Const Zakon As String = "zakon.png"
    Public Const ZakonHover As String = "zakon_hover.png"
    Public Const Folder_open As String = "folder_open.gif"


    Public Const Current_procedure As String = "current_procedure.png"
    Public Const NewAction As String = "new_action.png"
    Public Const NewProcedure As String = "new_procedure.png"
    Public Const NewClaim As String = "new_claim.png"
    Public Const PropertyProcedure As String = "property_procedure.png"
    Public Const PropertyAction = "property_action.png"
    Public Const ChangeTask As String = "changetask.png"
    Public Const ControlSearch As String = "control_search.png"
    Public Const ButtonSearchHover As String = "button_search_in_lookup_hover.png"
    Public Const ButtonSearchOn As String = "button_search_in_lookup_on.png"
    Public Const SearchZoom As String = "search_zoom.png"
    Public Const Clone As String = "clone.png"
    Public Const CloneTemplate As String = "clone_template.png"
    Public Const ClaimDistribute As String = "claim-distribute.png"
    ''' <summary>
    ''' The two capital C letters in this identifier are Cyrillic characters. Any reference must use
    ''' those same characters, because a name typed with Latin C is a different identifier.
    ''' </summary>
    Public Const СreditorСard As String = "creditor_card.png"
    Public Const BuilderCategory As String = "builder.png"
    Public Const BuildersList As String = "builders_list.png"
    Public Const BuilderAssembly As String = "builderassembly.png"
    Public Const CopyRepresentatives As String = "copy_representatives.png"
    Public Const CopyConstructionParticipants As String = "copy_construction_participants.png"
    Public Const CopyOperation As String = "copy_operation.png"


    ''' <summary>
    ''' Collapse and expand, and checked and unchecked, are kept as separate images rather than one
    ''' image drawn two ways.
    ''' </summary>
    Public Const GroupCollapse As String = "group_collapse.png"
    Public Const GroupExpand As String = "group_expand.png"
    Public Const Checked As String = "checkbox_checked.png"
    Public Const UnChecked As String = "checkbox_unchecked.png"

    Public Const Calendar As String = "calendar.png"
    Public Const SortingAsc As String = "SortingAsc.png"
    Public Const SortingDesc As String = "SortingDesc.png"

    Public Const NewItem As String = "new_item.png"

    Public Const P_procedure As String = "p_procedure.png"
    Public Const P_finanaliz As String = "p_finanaliz.png"
    Public Const P_docflow As String = "p_docflow.png"
    Public Const P_accounting As String = "p_accounting.png"
    Public Const P_assembly As String = "p_accounting.png"
    Public Const P_massa As String = "p_massa.png"
    Public Const P_contact As String = "p_contact.png"
    Public Const P_creditor As String = "p_creditor.png"
    Public Const P_registry As String = "p_registry.png"
    Public Const P_action As String = "p_action.png"
    Public Const P_analytics As String = "p_analytics.png"

    Public Const InfoHover As String = "InfoHover2.png"
    Public Const Info As String = "Info2.png"

    Public Const DeleteHover As String = "DeleteHover.png"
    Public Const Preview As String = "preview.png"
    Public Const Edit As String = "edit.png"
    Public Const EditHover As String = "editHover.png"
    Public Const Done As String = "Done.png"
    Public Const DoneHover As String = "DoneHover.png"
    Public Const DeleteRed As String = "DeleteRed.png"
    Public Const DeleteRedHover As String = "DeleteRedHover.png"
    Public Const OpenDoc As String = "OpenDoc.png"
    Public Const OpenDocHover As String = "OpenDocHover.png"

    Public Const CloseIcon As String = "CloseIcon.png"
    Public Const MinimizeIcon As String = "MinimizeIcon.png"
    Public Const ExpandIcon As String = "ExpandIcon.png"

    Public Const UnpinIcon As String = "UnpinIcon.png"
    Public Const PinIcon As String = "PinIcon.png"
    Public Const AuthIcon As String = "AuthIcon.png"


    Public Const TAddElement2 As String = "TAddElement2.png"

    ''' <summary>
    ''' The short A_ names and the longer AdminImg names further down point to different files, even
    ''' where their suffixes match, such as path, db, reg1 and reg2.
    ''' </summary>
    Public Const A_path As String = "a_path.png"
    Public Const A_db As String = "a_db.png"
    Public Const A_reg1 As String = "a_reg1.png"
    Public Const A_reg2 As String = "a_reg2.png"

    Public Const User_man As String = "user_man.png"
    Public Const User_woman As String = "user_woman.png"
    Public Const TScales As String = "TScales.png"
    Public Const Archive As String = "archive.png"
    Public Const Deleted As String = "deleted.png"
    Public Const Stoped As String = "stoped.png"
    Public Const Check As String = "check.png"
    Public Const Moved As String = "moved.png"
    Public Const Linked As String = "linked.png"
    Public Const Otkaz As String = "otkaz.png"

    Public Const Attached As String = "attached.png"

    ''' <summary>
    ''' These four names are the normal, hover, inactive and pressed ("On") images of one button,
    ''' told apart only by their suffix.
    ''' </summary>
    Public Const TAddButton As String = "TAddButton.png"
    Public Const TAddButtonHover As String = "TAddButtonHover.png"
    Public Const TAddButtonInactive As String = "TAddButtonInactive.png"
    Public Const TAddButtonOn As String = "TAddButtonOn.png"

    Public Const TDownArrowSmall As String = "TDownArrowSmall.png"

    Public Const TClip As String = "TClip.png"
    Public Const TConnect As String = "TConnect.png"
    Public Const TDelete As String = "TDelete.png"
    Public Const TClone As String = "TClone.png"
    Public Const TEditTable As String = "TEditTable.png"
    Public Const TExportExcel As String = "TExportExcel.png"
    Public Const TExportWord As String = "TExportWord.png"
    Public Const TPrintEnvelope As String = "TPrintEnvelope.png"
    Public Const TOpenInfo As String = "TOpenInfo.png"
    Public Const TCopy As String = "TCopy.png"
    Public Const TBalance As String = "TBalance.png"
    Public Const TAddElement As String = "TAddElement.png"
    Public Const TDeleteGroup As String = "TDeleteGroup.png"
    Public Const TBudget As String = "TBudget.png"
    Public Const TMailOutRegistry As String = "TMailOutRegistry.png"


    Public Const TMailRegistryIcon As String = "TMailRegistryIcon.png"
    Public Const TDelete2 As String = "TDelete2.png"

    Public Const TPrint As String = "TPrint.png"
    Public Const TPrint2 As String = "TPrint2.png"


    ''' <summary>
    ''' This group uses .gif while most T-prefixed icons above use .png, so the extension cannot be
    ''' assumed from the prefix.
    ''' </summary>
    Public Const TAddHuman As String = "TAddHuman.gif"
    Public Const TDeleteHuman As String = "TDeleteHuman.gif"
    Public Const TFilter As String = "TFilter.gif"
    Public Const TFire As String = "TFire.gif"
    Public Const TRefreshHuman As String = "TRefreshHuman.gif"


    Public Const TExcel As String = "TExcel.gif"
    Public Const TOpenFolder As String = "TOpenFolder.png"
    Public Const TOpenFolder2 As String = "TOpenFolder2.png"


    ''' <summary>
    ''' The FormButton and FormRedButton sets each have normal, hover and On images, following the
    ''' same suffix scheme as TAddButton.
    ''' </summary>
    Public Const FormButton As String = "FormButton.png"
    Public Const FormButtonHover As String = "FormButtonHover.png"
    Public Const FormButtonOn As String = "FormButtonOn.png"

    Public Const FormRedButton As String = "FormRedButton.png"
    Public Const FormRedButtonHover As String = "FormRedButtonHover.png"
    Public Const FormRedButtonOn As String = "FormRedButtonOn.png"

    Public Const Success As String = "Success.png"
    Public Const Processing As String = "Processing.png"
    Public Const NotFound As String = "NotFound.png"
    Public Const LoadBar As String = "LoadBar.gif"
    Public Const LoadBarMini As String = "LoadBarMini.gif"

    Public Const Analytics As String = "analytics.png"
    Public Const RealExpense As String = "RealExpense.png"

    Public Const EgrulBarcode1 As String = "egrul_barcode_1.png"
    Public Const EgrulBarcode2 As String = "egrul_barcode_2.png"
    ''' <summary>
    ''' A hyphen is not allowed in an identifier, so this file name contains "2-2" while the member
    ''' name uses "2_2".
    ''' </summary>
    Public Const EgrulBarcode2_2 As String = "egrul_barcode_2-2.png"
    Public Const EgrulBarcode3 As String = "egrul_barcode_3.png"
    Public Const EgrulBarcode4 As String = "egrul_barcode_4.png"
    Public Const EgrulBarcode5 As String = "egrul_barcode_5.png"
    Public Const EgrulBarcode6 As String = "egrul_barcode_6.png"
    Public Const EgrulBarcode7 As String = "egrul_barcode_7.png"

    Public Const ExcelOkIcon As String = "excel_ok_icon.png"
    Public Const ExcelErrorIcon As String = "excel_error_icon.png"

    Public Const AdminImgBottom As String = "form-admin-img-bottom.png"
    Public Const AdminImgRefresh As String = "form-admin-img-refresh.png"
    Public Const AdminImgStick As String = "form-admin-img-stick.png"
    Public Const AdminImgAuthorization As String = "form-admin-img-authorization.png"
    Public Const AdminImgDB As String = "form-admin-img-db.png"
    Public Const AdminImgPath As String = "form-admin-img-path.png"
    Public Const AdminImgReg1 As String = "form-admin-img-reg1.png"
    Public Const AdminImgReg2 As String = "form-admin-img-reg2.png"

    Public Const HelpQuest As String = "help_icon.png"

    Public Const CopyIcon As String = "copy_icon.png"
    Public Const CopyIconRed As String = "copy_icon_red.png"

    Public Const MonitoringProcedures As String = "monitoring_procedures.png"
    Public Const MonitoringProceduresHover As String = "monitoring_procedures_hover.png"

    ''' <summary>
    ''' Creates a throwaway IconList only to obtain its runtime type, then passes that type and the
    ''' file name to Common.ImageHelper.LoadImageFromResource. Since the instance is created here,
    ''' its type is always IconList itself, never a subclass. Callers own the returned Image and
    ''' should dispose it, as GetBitmapImage does.
    ''' </summary>
    Public Shared Function GetImage(imageName As String) As Image
        Return Common.ImageHelper.LoadImageFromResource(New IconList().GetType(), imageName)
    End Function

    ''' <summary>
    ''' Converts a resource image into a WPF BitmapImage. The GDI+ image from GetImage is re-encoded
    ''' as PNG into a memory stream, and the bitmap decodes from that stream, so a .gif source is
    ''' also delivered as PNG data. For a multi-frame GIF, only the active frame is written.
    ''' </summary>
    Public Shared Function GetBitmapImage(imageName As String) As System.Windows.Media.Imaging.BitmapImage
        Dim bitmap As New System.Windows.Media.Imaging.BitmapImage()

        ' BitmapImage only accepts source settings between BeginInit and EndInit. BeginInit
        ' therefore has to come before StreamSource is set.
        bitmap.BeginInit()
        ' This stream is not disposed, because it becomes the bitmap's StreamSource. Closing it
        ' here could leave the bitmap with nothing to decode.
        Dim memoryStream As New System.IO.MemoryStream()
        ' The Using block disposes the GDI+ image once its bytes are copied into the stream, and
        ' the bitmap does not need it after that. If GetImage yields Nothing, Using accepts it,
        ' but the Save call then throws NullReferenceException.
        Using sourceImage As Image = GetImage(imageName)
            sourceImage.Save(memoryStream, System.Drawing.Imaging.ImageFormat.Png)
        End Using
        ' Save leaves the stream position at the end of the data. Without rewinding to 0, the
        ' decoder would start reading past the last byte and find no image.
        memoryStream.Seek(0, System.IO.SeekOrigin.Begin)
        bitmap.StreamSource = memoryStream
        ' EndInit applies StreamSource and starts decoding. A bad stream surfaces as an exception
        ' here rather than later.
        bitmap.EndInit()
        ' The bitmap is returned without being frozen, so as a WPF DispatcherObject it belongs to
        ' the thread that called this method.
        Return bitmap
    End Function
End Class
