' Builds printable lists and record cards about debtors, creditors, contacts, procedures, assets
' and correspondence. Each public Print method takes rows or an ID, loads any extra data through
' the business-object classes, and writes values into an XML document; every value passes through
' AppendChildNode, which wraps it in CDATA. The finished document goes to OpenWordDocument or
' OpenExcelDocument. Both run TransformXml, which applies reports\<template>.xslt from the
' configured template root and passes the resulting bytes to GeneratorUtil; if the template is
' missing, a warning is shown and nothing opens. Most list printers catch exceptions into
' Alert.Error, while the card and registry printers only restore the cursor in Finally.
Imports GARTARO.Data
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.BO.Mail
Imports OBVEVO.Common
Imports System.Collections.Generic
Imports System.Text
Imports System.Xml
Imports OBVEVO.Common.StringUtils
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Xml.Schema
Imports OBVEVO.Common.Util
Imports System.Xml.Xsl
Imports System.Globalization
Imports System.Windows.Forms
Imports OBVEVO.Data.DBCommon
Imports GARTARO.ProcedureStatus.Data
Imports GARTARO.NameDeclension.Core
Imports GARTARO.Debtor.Main
Imports GARTARO.Debtor.Main.DebtorFamily.Data
Imports log4net
Imports log4net.Config
Imports GARTARO.Domain
Imports OBVEVO.Domain.DebtorFamily
Imports OBVEVO.Domain.PassportDocument
Imports OBVEVO.Data.CS
Imports OBVEVO.Common.CS
Imports AMA.FM
Imports Slepov.Russian.СуммаПрописью

Namespace BO
  Public Class ReportBO
    ''' <summary>
    ''' Used only by PrintManagerProcedureList. It logs per-row account and meeting lookup failures
    ''' there, so one bad procedure does not stop the whole list.
    ''' </summary>
    Private Shared ReadOnly _log As ILog = LogManager.GetLogger(GetType(ReportBO))

#Region "Списки"

#Region "Приказы"

    ''' <summary>
    ''' Печать приказов
    ''' </summary>
    ''' <param name="rows"></param>
    ''' <remarks></remarks>
    Public Shared Sub PrintMailOrderList(ByVal rows As IList)
      ' Writes one "mail" element per order row under a "Приказы" header and renders the
      ' MailOrderList template. Null columns are left out of the record, so a record may lack any
      ' of its optional children.
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode

      ' The wait cursor is set before the Try, so the Finally below restores the default cursor
      ' even when building or rendering throws.
      Cursor.Current = Cursors.WaitCursor
      Try

        ' GeneratorUtil supplies the base document and its root node; every record this method
        ' writes is appended to that root.
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)
        AppendChildNode(xmlDoc, root, "Header", "Приказы")

        ' The For Each cast requires every element of rows to be a MailOrderRow. Any other element
        ' raises InvalidCastException, which the Catch turns into an error alert with no document.
        For Each rowsRow As MailOrderDS.MailOrderRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("mail"))

          ' Numbers are 1-based list positions: the first row gets "1", the tenth "10". IndexOf
          ' returns the first match, so a row object present twice in the list would get the same
          ' number both times.
          AppendChildNode(xmlDoc, node, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))

          If Not rowsRow.Isdocument_nameNull Then
            AppendChildNode(xmlDoc, node, "document_name", rowsRow.document_name.Replace("]]>", "]] >"))
          End If
          If Not rowsRow.Ismail_numberNull Then
            AppendChildNode(xmlDoc, node, "mail_number", rowsRow.mail_number)
          End If
          If Not rowsRow.Issend_dateNull Then
            ' ToShortDateString follows the current culture, so the printed date pattern depends
            ' on the user's regional settings.
            AppendChildNode(xmlDoc, node, "send_date", rowsRow.send_date.ToShortDateString())
          End If

        Next
        ' The template name selects reports\MailOrderList.xslt under the template root (see
        ' TransformXml).
        OpenWordDocument(xmlDoc, "MailOrderList")

      Catch ex As Exception
        ' Any failure, whether a bad row cast, a lookup or a render error, ends here with a
        ' message box, and no document is opened.
        Alert.Error("Ошибка при печати списка приказов", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "Прочие документы"
    ''' <summary>
    ''' Same layout as PrintMailOrderList, but over MailOtherRow items, with its own header text and
    ''' the MailOtherList template.
    ''' </summary>
    Public Shared Sub PrintMailOtherList(ByVal rows As IList)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode

      Cursor.Current = Cursors.WaitCursor
      Try

        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)
        AppendChildNode(xmlDoc, root, "Header", "Реестр прочих документов")

        For Each rowsRow As MailOtherDS.MailOtherRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("mail"))

          AppendChildNode(xmlDoc, node, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))

          If Not rowsRow.Isdocument_nameNull Then
            AppendChildNode(xmlDoc, node, "document_name", rowsRow.document_name.Replace("]]>", "]] >"))
          End If
          If Not rowsRow.Ismail_numberNull Then
            AppendChildNode(xmlDoc, node, "mail_number", rowsRow.mail_number)
          End If
          If Not rowsRow.Issend_dateNull Then
            AppendChildNode(xmlDoc, node, "send_date", rowsRow.send_date.ToShortDateString())
          End If
        Next
        OpenWordDocument(xmlDoc, "MailOtherList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка прочих документов", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "Договоры"
    ''' <summary>
    ''' Unlike the other mail lists, this one writes the debtor's name once as a "DebtorName" child
    ''' of the root before the records. It also writes the mail number under "dogovor_number".
    ''' </summary>
    Public Shared Sub PrintMailAgreementList(ByVal rows As IList, ByVal DebtorName As String)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode
      Dim node As XmlNode

      Cursor.Current = Cursors.WaitCursor
      Try

        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        node = xmlDoc.CreateElement("DebtorName")
        ' This node is built by hand rather than through AppendChildNode, but with the same "]]>"
        ' splitting so the CDATA stays well formed. A Nothing DebtorName makes Replace throw, and
        ' the Catch reports it.
        node.InnerXml = xmlDoc.CreateCDataSection(DebtorName.Replace("]]>", "]] >")).OuterXml

        root.AppendChild(node)

        For Each rowsRow As MailAgreementDS.MailAgreementRow In rows
          Dim nodeMail As XmlNode
          nodeMail = root.AppendChild(xmlDoc.CreateElement("mail"))

          AppendChildNode(xmlDoc, nodeMail, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))

          If Not rowsRow.Iscontact_nameNull Then
            ' The contact's name goes into a "contact" element of each record, a child the other
            ' mail lists do not have.
            AppendChildNode(xmlDoc, nodeMail, "contact", rowsRow.contact_name.Replace("]]>", "]] >"))
          End If
          If Not rowsRow.Isdocument_nameNull Then
            AppendChildNode(xmlDoc, nodeMail, "document_name", rowsRow.document_name.Replace("]]>", "]] >"))
          End If
          If Not rowsRow.Ismail_numberNull Then
            AppendChildNode(xmlDoc, nodeMail, "dogovor_number", rowsRow.mail_number)
          End If
          If Not rowsRow.Issend_dateNull Then
            AppendChildNode(xmlDoc, nodeMail, "send_date", rowsRow.send_date.ToShortDateString())
          End If
        Next
        OpenWordDocument(xmlDoc, "MailAgreementList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка договоров", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "Исходящая корреспонденция"
    ''' <summary>
    ''' Accepts plain DataRows from several different tables and checks per row which columns exist.
    ''' This lets one method print both the full outgoing list and mailings made on request.
    ''' </summary>
    Public Shared Sub PrintMailOutList(ByVal rows As IList)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode

      Cursor.Current = Cursors.WaitCursor
      Try
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        For Each rowsRow As DataRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("mail"))

          AppendChildNode(xmlDoc, node, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))

          ' Field(Of String) returns Nothing for a DBNull sender, and AppendChildNode then throws
          ' on Nothing.Replace. The inner Catch turns that into an empty sender element instead of
          ' a failed list.
          If rowsRow.Table.Columns.Contains("sender") Then
            ' Только для всех исходящих
            Try
              AppendChildNode(xmlDoc, node, "sender", rowsRow.Field(Of String)("sender"))
            Catch ex As Exception
              ' Рассылка по запросу у кредиторов
              AppendChildNode(xmlDoc, node, "sender", String.Empty)
            End Try
          Else
            ' Рассылка по запросу должнику
            AppendChildNode(xmlDoc, node, "sender", String.Empty)
          End If

          ' The value here is passed straight through. If registry_name or document_name is null,
          ' AppendChildNode throws, and the outer Catch reports that for the whole list.
          If rowsRow.Table.Columns.Contains("registry_name") Then
            'Все исходящие
            AppendChildNode(xmlDoc, node, "document_name", rowsRow.Field(Of String)("registry_name"))
          Else
            'Рассылка по запросу должнику и кредитору
            AppendChildNode(xmlDoc, node, "document_name", rowsRow.Field(Of String)("document_name"))
          End If

          If rowsRow.Table.Columns.Contains("registry_number") Then
            'Все исходящие
            AppendChildNode(xmlDoc, node, "mail_number", rowsRow.Field(Of String)("registry_number"))
          Else
            'Рассылка по запросу должнику и кредитору
            AppendChildNode(xmlDoc, node, "mail_number", rowsRow.Field(Of String)("mail_number"))
          End If

          ' Field(Of DateTime) throws on DBNull because a DateTime cannot hold Nothing. The Catch
          ' then writes an empty send_date, so the element is present whenever the column exists.
          If rowsRow.Table.Columns.Contains("send_date") Then
            Dim sendDate As DateTime = DateTime.MinValue
            Try
              sendDate = rowsRow.Field(Of DateTime)("send_date")
              AppendChildNode(xmlDoc, node, "send_date", sendDate.ToShortDateString())
            Catch ex As Exception
              AppendChildNode(xmlDoc, node, "send_date", String.Empty)
            End Try
          End If

          ' When the table lacks this column there is no receipt_date child at all. When the
          ' column exists but the value is null, the child is written empty.
          If rowsRow.Table.Columns.Contains("receipt_date") Then
            ' ТОЛЬКО ДЛЯ РЕЕСТРА
            Dim receiptDate As DateTime = DateTime.MinValue
            Try
              receiptDate = rowsRow.Field(Of DateTime)("receipt_date")
              AppendChildNode(xmlDoc, node, "receipt_date", receiptDate.ToShortDateString())
            Catch ex As Exception ' если IsNull
              AppendChildNode(xmlDoc, node, "receipt_date", String.Empty)
            End Try
          End If

          ' Only presence is tested here. Any non-null mail_registry_id reads as "Включено";
          ' DBNull makes Field(Of Guid) throw, and the Catch writes "Не включено".
          If rowsRow.Table.Columns.Contains("mail_registry_id") Then
            'Все исходящие
            Dim mailRegistryID As Guid
            Try
              mailRegistryID = rowsRow.Field(Of Guid)("mail_registry_id")
              AppendChildNode(xmlDoc, node, "registry", "Включено")
            Catch ex As Exception
              AppendChildNode(xmlDoc, node, "registry", "Не включено")
            End Try
          End If

        Next
        ' The fourth argument becomes the opened document's display name instead of the template
        ' name.
        OpenWordDocument(xmlDoc, "MailOutList", "", "Исходящая корреспонденция")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка исходящей корреспонденции", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "Отчет по входящей корреспонденции"
    ''' <summary>
    ''' Maps incoming mail rows to "mail" elements. It includes receipt_date, which the outgoing
    ''' list writes only when that column exists.
    ''' </summary>
    Public Shared Sub PrintMailInList(ByVal rows As IList)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode

      Cursor.Current = Cursors.WaitCursor
      Try
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        For Each rowsRow As MailDS.MailInRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("mail"))

          AppendChildNode(xmlDoc, node, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))

          If Not rowsRow.IssenderNull Then
            AppendChildNode(xmlDoc, node, "sender", rowsRow.sender)
          End If
          If Not rowsRow.Isdocument_nameNull Then
            AppendChildNode(xmlDoc, node, "document_name", rowsRow.document_name)
          End If
          If Not rowsRow.Ismail_numberNull Then
            AppendChildNode(xmlDoc, node, "mail_number", rowsRow.mail_number)
          End If
          If Not rowsRow.Issend_dateNull Then
            AppendChildNode(xmlDoc, node, "send_date", rowsRow.send_date.ToShortDateString())
          End If
          If Not rowsRow.Isreceipt_dateNull Then
            AppendChildNode(xmlDoc, node, "receipt_date", rowsRow.receipt_date.ToShortDateString())
          End If
        Next
        OpenWordDocument(xmlDoc, "MailInList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка входящей корреспонденции", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "Список дебиторской задолженности"
    ''' <summary>
    ''' Records carry each row's own DebtNumber rather than a list position, so the numbers come
    ''' from the data, not from print order.
    ''' </summary>
    Public Shared Sub PrintDeptorsDebtList(ByVal rows As IList)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode

      Cursor.Current = Cursors.WaitCursor
      Try

        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        For Each rowsRow As DeptorsDebtDS.DeptorsDebtRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("debt"))

          If Not rowsRow.IsDebtNumberNull Then
            AppendChildNode(xmlDoc, node, "DebtNumber", rowsRow.DebtNumber.ToString())
          End If
          If Not rowsRow.IsDebitorNameNull Then
            AppendChildNode(xmlDoc, node, "DebitorName", rowsRow.DebitorName)
          End If
          If Not rowsRow.IsDebitorAddressNull Then
            AppendChildNode(xmlDoc, node, "DebitorAddress", rowsRow.DebitorAddress)
          End If
          If Not rowsRow.IsSummNull Then
            ' "0.00" always prints two decimals using the current culture's separator; for
            ' example, 1500.5 becomes "1500.50" or "1500,50".
            AppendChildNode(xmlDoc, node, "Summ", rowsRow.Summ.ToString("0.00"))
          End If
          If Not rowsRow.IsDebtDateNull Then
            AppendChildNode(xmlDoc, node, "DebtDate", rowsRow.DebtDate.ToShortDateString())
          End If
          If Not rowsRow.IsDebtStatusNull Then
            ' Status codes 0, 1 and 2 map to the three labels. Any other code adds no State
            ' element to the record.
            Select Case rowsRow.DebtStatus
              Case 0  'Не погашена
                AppendChildNode(xmlDoc, node, "State", "Не погашена")
                Exit Select
              Case 1
                AppendChildNode(xmlDoc, node, "State", "Взыскана")
                Exit Select
              Case 2
                AppendChildNode(xmlDoc, node, "State", "Списана")
                Exit Select
              Case Else
                Exit Select
            End Select
          End If
        Next
        OpenWordDocument(xmlDoc, "DeptorsDebtList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка дебиторской задолженности", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "Список имущества, находящегося у третьих лиц"
    ''' <summary>
    ''' Same shape as the debt list: each property row becomes a "debt" element, numbered by its own
    ''' PropNumber instead of a list position.
    ''' </summary>
    Public Shared Sub PrintDeptorsPropertyList(ByVal rows As IList)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode

      Cursor.Current = Cursors.WaitCursor
      Try

        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        For Each rowsRow As DeptorsPropertyDS.DeptorsPropertyRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("debt"))

          If Not rowsRow.IsPropNumberNull Then
            AppendChildNode(xmlDoc, node, "PropNumber", rowsRow.PropNumber.ToString())
          End If
          If Not rowsRow.IsPropNameNull Then
            AppendChildNode(xmlDoc, node, "PropName", rowsRow.PropName)
          End If
          If Not rowsRow.IsPropOwnerNull Then
            AppendChildNode(xmlDoc, node, "PropOwner", rowsRow.PropOwner)
          End If
          If Not rowsRow.IsPropPriceEstimationNull Then
            AppendChildNode(xmlDoc, node, "PropPriceEstimation", rowsRow.PropPriceEstimation.ToString("0.00"))
          End If
          If Not rowsRow.IsPropNoteNull Then
            AppendChildNode(xmlDoc, node, "PropNote", rowsRow.PropNote)
          End If
        Next
        OpenWordDocument(xmlDoc, "DeptorsPropertyList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка имущества, находящегося у третьих лиц", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "Список контрагентов"
    ''' <summary>
    ''' Converts contact rows to "contact" elements. The full name is written under "lastname" and
    ''' the contact type name under "description".
    ''' </summary>
    Public Shared Sub PrintContactList(ByVal rows As IList)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode

      Try
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        For Each rowsRow As ContactDS.ContactRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("contact"))

          AppendChildNode(xmlDoc, node, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))

          If Not rowsRow.IsContactFullNameNull Then
            ' ContactFullName supplies the whole name here, even though the element is called
            ' "lastname".
            AppendChildNode(xmlDoc, node, "lastname", rowsRow.ContactFullName)
          End If
          If Not rowsRow.IsphoneNull Then
            AppendChildNode(xmlDoc, node, "phone", rowsRow.phone)
          End If
          If Not rowsRow.IsContactTypeNameNull Then
            AppendChildNode(xmlDoc, node, "description", rowsRow.ContactTypeName)
          End If
        Next
        OpenWordDocument(xmlDoc, "ContactList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка контрагентов", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "Список объектов конкурсной массы"
    ''' <summary>
    ''' Prints the asset list. Rows whose item_id is Guid.Empty get only a number and a name, with
    ''' no quantity, prices or remarks.
    ''' </summary>
    Public Shared Sub PrintMassList(ByVal rows As IList)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode

      Try
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        For Each rowsRow As ItemListDS.ItemListRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("mass"))

          AppendChildNode(xmlDoc, node, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))

          If Not rowsRow.IsnameNull Then
            AppendChildNode(xmlDoc, node, "name", rowsRow.name)
          End If
          If (rowsRow.item_id <> Guid.Empty) Then
            ' A zero quantity is treated like a missing one, so neither the quantity nor its unit
            ' is printed for it.
            If (Not rowsRow.IsquantityNull AndAlso rowsRow.quantity <> 0) Then
              AppendChildNode(xmlDoc, node, "quantity", rowsRow.quantity.ToString())
              If Not rowsRow.IsvalutaNull Then
                ' The leading space in this value and the two price values below is part of the
                ' text handed to the template.
                AppendChildNode(xmlDoc, node, "valuta", " " + rowsRow.valuta)
              End If
            End If
            If Not rowsRow.Isprice_balanceNull Then
              AppendChildNode(xmlDoc, node, "price_balance", " " + rowsRow.price_balance.ToString("0.00"))
            End If
            If Not rowsRow.Isprice_estimationNull Then
              AppendChildNode(xmlDoc, node, "price_estimation", " " + rowsRow.price_estimation.ToString("0.00"))
            End If

            ' Each remark is added with a leading separator, and the first separator is removed at
            ' the end. For example, comment "A" plus the sold flag build "<br/>A<br/>Продано",
            ' which is written as "A<br/>Продано".
            Dim strCommentValue As String = String.Empty
            ' The separator ends up as literal text inside the CDATA section, so turning it into a
            ' line break is left to the template.
            Dim commentRowsSeparator As String = "<br/>"

            If Not rowsRow.IscommentNull Then
              strCommentValue &= commentRowsSeparator & rowsRow.comment
            End If
            If Not rowsRow.Isitem_excludeNull AndAlso rowsRow.item_exclude Then
              strCommentValue &= commentRowsSeparator & "Не включено в КМ"
            End If
            If Not rowsRow.Isitem_depositNull AndAlso rowsRow.item_deposit Then
              strCommentValue &= commentRowsSeparator & "Залог"
            End If
            If Not rowsRow.Isitem_soldNull AndAlso rowsRow.item_sold Then
              strCommentValue &= commentRowsSeparator & "Продано"
            End If
            ' With no comment and no flags set the string stays empty, and no comment element is
            ' written, which also keeps Substring from running on an empty string.
            If strCommentValue <> String.Empty Then
              AppendChildNode(xmlDoc, node, "comment", strCommentValue.Substring(commentRowsSeparator.Length))
            End If
          End If
        Next
        OpenWordDocument(xmlDoc, "MassList")
      Catch ex As Exception
        Alert.Error("Ошибка при печати списка объектов  конкурсной массы", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "Список групп активов в конкурсной массе"
    ''' <summary>
    ''' Builds an asset-group summary for one procedure in two passes. The first covers ordinary
    ''' groups, each with its item count and four price totals, followed by a grand total. The
    ''' second covers two special groups, totalled by item_sum, with their own total. There is no
    ''' Try, so any lookup failure reaches the caller.
    ''' </summary>
    Public Shared Sub PrintMassGroupsList(ByVal ManProcID As Guid)

      Dim doc As XmlDocument = GeneratorUtil.CreateXmlHeader("")
      Dim root As XmlNode = GeneratorUtil.GetXmlHeaderRoot(doc)
      Dim nameNode As XmlNode = doc.CreateElement("DebtorName")
      Dim numberOfItems As Integer = 0
      ' These are the grand totals across ordinary groups; summ instead collects the special
      ' groups of the second pass.
      Dim balansStoimost, ostatochnStoimost, otsenochStoimost, tsenaProdaji, summ As Double
      balansStoimost = 0.0
      ostatochnStoimost = 0.0
      otsenochStoimost = 0.0
      tsenaProdaji = 0.0
      summ = 0

      ' ManagerProcedure(0) and Deptor(0) require both lookups to return a row. The debtor name is
      ' read before the empty-group check below, so it is fetched even when nothing gets printed.
      Dim deptorID As Guid = ManagerProcedureBO.GetByManProcId(ManProcID).ManagerProcedure(0).deptor_id

      nameNode.InnerXml = doc.CreateCDataSection(DeptorBO.GetById(deptorID).Deptor(0).fullname.Replace("]]>", "]] >")).OuterXml
      root.AppendChild(nameNode)

      Dim groups As ItemGroupDS.ItemGroupDataTable = ItemGroupBO.GetList(ManProcID).ItemGroup
      ' With no groups at all, the user gets a warning and no document opens.
      If groups.Count = 0 Then
        OBVEVO.Common.Alert.Warning(Nothing, "Нет данных для печати")
        Return
      End If

      For Each group As ItemGroupDS.ItemGroupRow In groups.Rows
        ' The three group IDs stored in Settings as Long are converted to Guid for comparison, and
        ' groups matching any of them are left out of this pass. And is not short-circuiting, so
        ' all three conversions run for every group.
        If group.group_id <> (Util.ConvertLongToGuid(CType(Settings.Instance.GR_NDS, Long))) And _
           group.group_id <> (Util.ConvertLongToGuid(CType(Settings.Instance.GR_BANKROLL, Long))) And _
           group.group_id <> (Util.ConvertLongToGuid(CType(Settings.Instance.GR_ALL, Long))) Then
          Dim items As ItemListDS.ItemListDataTable = ItemListBO.GetByGroup(ManProcID, group.group_id).ItemList
          Dim numberOfItemsGr As Integer = 0
          Dim balansStoimostGr, ostatochnStoimostGr, otsenochStoimostGr, tsenaProdajiGr As Double
          balansStoimostGr = 0.0
          ostatochnStoimostGr = 0.0
          otsenochStoimostGr = 0.0
          tsenaProdajiGr = 0.0
          numberOfItemsGr = items.Count
          For Each item As ItemListDS.ItemListRow In items.Rows
            ' Each price column feeds one element: price_balance goes to BalansStoimost,
            ' price_estimation to OstatochnStoimost, price_permanent to OtsenochStoimost and
            ' price_sold to TsenaProdaji. A null price adds nothing.
            If Not item.Isprice_balanceNull() Then balansStoimostGr += item.price_balance
            If Not item.Isprice_estimationNull() Then ostatochnStoimostGr += item.price_estimation
            If Not item.Isprice_permanentNull() Then otsenochStoimostGr += item.price_permanent
            If Not item.Isprice_soldNull() Then tsenaProdajiGr += item.price_sold
          Next
          Dim nodeMass As XmlNode = doc.CreateElement("MassaGroup")
          root.AppendChild(nodeMass)
          AppendChildNode(doc, nodeMass, "GroupName", group.name)
          ' The item count is an Integer and is converted to text when passed to AppendChildNode.
          AppendChildNode(doc, nodeMass, "NumberOfItems", numberOfItemsGr)
          ' "##,##0.00" adds group separators and two decimals using the current culture's
          ' symbols; for example, 1234567.8 prints as "1,234,567.80" under an English culture.
          AppendChildNode(doc, nodeMass, "BalansStoimost", Format(balansStoimostGr, "##,##0.00"))
          AppendChildNode(doc, nodeMass, "OstatochnStoimost", Format(ostatochnStoimostGr, "##,##0.00"))
          AppendChildNode(doc, nodeMass, "OtsenochStoimost", Format(otsenochStoimostGr, "##,##0.00"))
          AppendChildNode(doc, nodeMass, "TsenaProdaji", Format(tsenaProdajiGr, "##,##0.00"))
          ' The group's figures are added to the grand totals only after its own element is
          ' written, so the total row below sums exactly the groups printed above it.
          numberOfItems += numberOfItemsGr
          balansStoimost += balansStoimostGr
          ostatochnStoimost += ostatochnStoimostGr
          otsenochStoimost += otsenochStoimostGr
          tsenaProdaji += tsenaProdajiGr
        End If
      Next
      ' The total row reuses the group element's children, with "Итого:" as its name, but sits
      ' under a separate ItogoGroup element.
      Dim nodeItogoMass As XmlNode = doc.CreateElement("ItogoGroup")
      root.AppendChild(nodeItogoMass)
      AppendChildNode(doc, nodeItogoMass, "GroupName", "Итого:")
      AppendChildNode(doc, nodeItogoMass, "NumberOfItems", numberOfItems)
      AppendChildNode(doc, nodeItogoMass, "BalansStoimost", Format(balansStoimost, "##,##0.00"))
      AppendChildNode(doc, nodeItogoMass, "OstatochnStoimost", Format(ostatochnStoimost, "##,##0.00"))
      AppendChildNode(doc, nodeItogoMass, "OtsenochStoimost", Format(otsenochStoimost, "##,##0.00"))
      AppendChildNode(doc, nodeItogoMass, "TsenaProdaji", Format(tsenaProdaji, "##,##0.00"))

      ' The count is reset here so that the second total counts only the special groups; summ was
      ' kept apart from the start.
      numberOfItems = 0

      For Each group As ItemGroupDS.ItemGroupRow In groups.Rows
        ' The second pass takes only the GR_NDS and GR_BANKROLL groups. The GR_ALL group appears
        ' in neither pass.
        If group.group_id = (Util.ConvertLongToGuid(CType(Settings.Instance.GR_NDS, Long))) Or group.group_id = (Util.ConvertLongToGuid(CType(Settings.Instance.GR_BANKROLL, Long))) Then
          Dim items As ItemListDS.ItemListDataTable = ItemListBO.GetByGroup(ManProcID, group.group_id).ItemList
          Dim numberOfItemsGr As Integer = 0
          Dim summGr As Double = 0.0
          numberOfItemsGr = items.Count
          For Each item As ItemListDS.ItemListRow In items.Rows
            ' These groups are summed by item_sum rather than by the four price columns; null sums
            ' add nothing.
            If Not item.Isitem_sumNull() Then summGr += item.item_sum
          Next
          Dim nodeMass As XmlNode = doc.CreateElement("MassaGroupNDS")
          root.AppendChild(nodeMass)
          AppendChildNode(doc, nodeMass, "GroupName", group.name.Replace("]]>", "]] >"))
          AppendChildNode(doc, nodeMass, "NumberOfItems", numberOfItemsGr)
          AppendChildNode(doc, nodeMass, "Summ", Format(summGr, "##,##0.00"))
          numberOfItems += numberOfItemsGr
          summ += summGr
        End If
      Next
      Dim nodeItogoMassNDS As XmlNode = doc.CreateElement("ItogoGroupNDS")
      root.AppendChild(nodeItogoMassNDS)
      AppendChildNode(doc, nodeItogoMassNDS, "GroupName", "Итого:")
      AppendChildNode(doc, nodeItogoMassNDS, "NumberOfItems", numberOfItems)
      AppendChildNode(doc, nodeItogoMassNDS, "Summ", Format(summ, "##,##0.00"))

      OpenWordDocument(doc, "MassGroupList")
    End Sub
#End Region

#Region "Список кредиторов"
    Public Shared Sub PrintCreditorList(ByVal rows As IList)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode

      Try
        Cursor.Current = Cursors.WaitCursor

        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        For Each rowsRow As ContactDS.ContactRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("creditor"))

          AppendChildNode(xmlDoc, node, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))

          If Not rowsRow.IslastnameNull Then
            AppendChildNode(xmlDoc, node, "CreditorFullName", ContactBO.GetFullName(rowsRow))
          End If
          If Not rowsRow.IsphoneNull Then
            AppendChildNode(xmlDoc, node, "phone", rowsRow.phone)
          End If
          If Not rowsRow.IscityNull Then
            AppendChildNode(xmlDoc, node, "SettlementFullName", rowsRow.city)
          End If
        Next
        OpenWordDocument(xmlDoc, "CreditorList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка кредиторов", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region
#Region "Список процедур"
    ''' <summary>
    ''' Renders the procedure list through the Excel path. Contacts, managers, accounts and meetings
    ''' are loaded in bulk once and searched per row, so each procedure needs only its own debtor,
    ''' finish-status and balance lookups.
    ''' </summary>
    Public Shared Sub PrintManagerProcedureList(ByVal rows As List(Of viewManagerProcedureListDS.ViewManagerProcedureListRow))
      ' An empty list or a Nothing first element is treated as an empty list, with a warning
      ' instead of a document.
      If rows.Count = 0 OrElse IsNothing(rows(0)) Then
        Alert.Warning(Nothing, "Список процедур пуст")
        Return
      End If

      Cursor.Current = Cursors.WaitCursor

      ' ToDictionary throws on a repeated key. These loads run before the Try, so such an error
      ' reaches the caller rather than Alert.Error.
      Dim contacts As Dictionary(Of Guid, ContactDS.ContactRow) = ContactBO.GetAll().Contact.ToDictionary(Function(cont) cont.contact_id, Function(cont) cont)
      Dim managers As Dictionary(Of Guid, ManagerDS.ManagerRow) = ManagerBO.GetAll().Manager.ToDictionary(Function(man) man.manager_id, Function(man) man)

      Dim da As DeptorAccountDS = DeptorAccountBO.GetAll
      Dim as_y As AssemblyDS = AssemblyBO.GetAll

      Try
        Dim xmlDoc As XmlDocument = GeneratorUtil.CreateXmlHeader("")
        Dim root As XmlNode = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)
        For Each rowsRow As viewManagerProcedureListDS.ViewManagerProcedureListRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("procedure"))

          ' rows is a List, so IndexOf does the same first-match scan as in the IList printers;
          ' the first procedure is numbered "1".
          AppendChildNode(xmlDoc, node, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))
          If Not rowsRow.Isverdict_def_idNull Then AppendChildNode(xmlDoc, node, "verdict_def_id", rowsRow.verdict_def_id)
          If Not rowsRow.Isd_nameNull Then AppendChildNode(xmlDoc, node, "d_name", rowsRow.d_shortname)

          ' FirstOrDefault lets a procedure whose debtor row is gone print without an address
          ' instead of failing.
          Dim deptor As DeptorDS.DeptorRow = DeptorBO.GetById(rowsRow.deptor_id).Deptor.FirstOrDefault
          If Not deptor Is Nothing Then
            ' The address is composed in form A from index, region, city and street; a result that
            ' is blank or only whitespace is not written.
            Dim deptorAddress As String = Address(deptor.post_index, deptor.region1, deptor.city, deptor.a_address, StringUtils.AddressForm.ФормаА)
            If Not String.IsNullOrWhiteSpace(deptorAddress) Then
              AppendChildNode(xmlDoc, node, "address", deptorAddress)
            End If
          End If

          If Not rowsRow.IsinnNull Then AppendChildNode(xmlDoc, node, "inn", rowsRow.inn)
          If Not rowsRow.IssnilsNull Then AppendChildNode(xmlDoc, node, "snils", rowsRow.snils)
          If Not rowsRow.IsogrnNull Then AppendChildNode(xmlDoc, node, "ogrn", rowsRow.ogrn)

          If Not rowsRow.Isprocedure_type_nameNull Then AppendChildNode(xmlDoc, node, "p_name", rowsRow.procedure_type_name)
          ' These dates use the culture-independent "yyyy-MM-ddTHH:mm:ss" pattern, with a literal
          ' T between date and time, unlike the dd.MM.yyyy text used for "closed".
          If Not rowsRow.Isprocedure_startNull Then AppendChildNode(xmlDoc, node, "procedure_start", rowsRow.procedure_start.ToString("yyyy-MM-ddTHH:mm:ss"))
          If Not rowsRow.Isprocedure_finishNull Then AppendChildNode(xmlDoc, node, "procedure_finish", rowsRow.procedure_finish.ToString("yyyy-MM-ddTHH:mm:ss"))
          If Not rowsRow.Isprocedure_continueNull Then AppendChildNode(xmlDoc, node, "procedure_continue", rowsRow.procedure_continue.ToString("yyyy-MM-ddTHH:mm:ss"))

          ' When a finish record exists and has a status, the "closed" element shows a date
          ' instead of the yes/no flag.
          Dim finishStatus As Domain.ManagerProcedure.ManagerProcedureFinishModel = (New ProcedureStatusDAO).GetManagerProcedureFinishById(rowsRow.manproc_id)
          If Not (finishStatus Is Nothing) AndAlso finishStatus.ProcedureFinishStatus <> Nothing Then

            'поле "Срок закрытия", сформирован согласно бизнес-правил, только дату, без времени
            Dim resolutionDate As Date = If(finishStatus.ResolutionDate = Nothing, finishStatus.CourtDate, finishStatus.ResolutionDate)
            ' In VB, comparing a Date with Nothing tests for the default Date value, so a finish
            ' record without a resolution date shows its court date here, printed without the
            ' time.
            AppendChildNode(xmlDoc, node, "closed", resolutionDate.ToString("dd.MM.yyyy"))
          Else
            ' Without a finish status, "closed" prints "Да" or "Нет" from the flag, and nothing at
            ' all when the flag is null.
            If Not rowsRow.IsclosedNull Then AppendChildNode(xmlDoc, node, "closed", IIf(rowsRow.closed, "Да", "Нет"))
          End If

          If Not rowsRow.Iscontact_idNull Then
            Dim contact As ContactDS.ContactRow = Nothing
            ' TryGetValue leaves contact as Nothing when the ID is not in the preloaded
            ' dictionary, so an unknown court contact simply omits CourtName.
            contacts.TryGetValue(rowsRow.contact_id, contact)
            If Not contact Is Nothing Then ' Звания вместо фамилий во всех документах, если такое поле есть (с 20.08.2014)
              ' An empty or missing shortname falls back to the contact's full name.
              Dim ForAllDocs As String = IIf(String.IsNullOrEmpty(contact.shortname), contact.ContactFullName, contact.shortname)

              AppendChildNode(xmlDoc, node, "CourtName", ForAllDocs)
            End If
          End If

          If Not rowsRow.Ismanager_idNull Then
            Dim man As ManagerDS.ManagerRow = Nothing
            managers.TryGetValue(rowsRow.manager_id, man)
            If Not man Is Nothing Then
              Dim firstName = String.Empty
              Dim lastName = String.Empty
              Dim middleName = String.Empty
              If Not man.IsfirstnameNull Then firstName = man.firstname
              If Not man.IslastnameNull Then lastName = man.lastname
              If Not man.IsmiddlenameNull Then middleName = man.middlename
              ' Missing name parts are passed as empty strings, so ShortName always receives three
              ' strings.
              Dim strManagerFullName As String = ShortName(firstName, middleName, lastName)
              AppendChildNode(xmlDoc, node, "ManagerName", strManagerFullName)
            End If
          End If

          '№ счета должника: первый активный счет должника
          Try
            ' This takes the first active account of this debtor from the preloaded table. And
            ' evaluates both tests, but the result is the same as AndAlso.
            Dim debtor_account As DeptorAccountDS.DeptorAccountRow = da.DeptorAccount.FirstOrDefault( _
               Function(d) d.deptor_id = rowsRow.deptor_id And d.is_active = True)
            If Not debtor_account Is Nothing Then

              Dim bank As ContactDS.ContactRow = Nothing
              contacts.TryGetValue(debtor_account.account_contact_id, bank)
              ' The bank name prefers shortname and falls back to lastname when the short name is
              ' null.
              If Not bank Is Nothing Then
                If Not bank.IsshortnameNull Then
                  AppendChildNode(xmlDoc, node, "BankName", bank.shortname)
                Else
                  AppendChildNode(xmlDoc, node, "BankName", bank.lastname)
                End If
              End If
              If Not debtor_account.IsaccountNull Then
                AppendChildNode(xmlDoc, node, "BankAccount", debtor_account.account)
              End If

              ' The balance grid is loaded for each procedure, but only when the debtor has an
              ' active account.
              Dim bdt As BalanceGridDS = AccountTransactionBO.GetBalanceGridTableData(rowsRow.manproc_id)
              For Each row As BalanceGridDS.BalanceGridDataRow In bdt.BalanceGridData
                ' The label match is case-insensitive through ToLower. Each matching row adds its
                ' own Balance element, and "F" prints a fixed-point number with the culture's
                ' default count of decimals.
                If row.balance_name.ToLower = "остаток" Then
                  If Not row.Isdebtor_balance_valueNull Then
                    AppendChildNode(xmlDoc, node, "Balance", row.debtor_balance_value.ToString("F"))
                  End If
                End If
              Next
            End If
          Catch ex As Exception
            ' The error is logged rather than rethrown, so the row stays in the list with whatever
            ' account elements were appended before the failure.
            _log.ErrorFormat("Ошибка при получении данных о счете должника: {0}", ex)
          End Try
          '№ счета должника. Конец

          'Ближайшее предстоящее собрание по процедуре (любого вида)
          Try
            ' Only meetings dated at or after the current moment qualify; a meeting earlier today
            ' is already excluded.
            Dim LastAssemblys = as_y.Assembly _
              .Where(Function(a) Not a.Isassembly_dateNull AndAlso _
                                 a.manproc_id = rowsRow.manproc_id AndAlso _
                                 a.assembly_date >= Date.Now)
            ' The earliest qualifying meeting wins. For example, meetings three and ten days ahead
            ' give the one three days ahead.
            Dim LastAssembly = LastAssemblys.OrderBy(Function(a) a.assembly_date).ToList.FirstOrDefault
            If Not LastAssembly Is Nothing Then
              Dim buf As New Text.StringBuilder

              buf.Append(LastAssembly.assembly_date.ToString("dd.MM.yyyy HH:mm"))
              ' A meeting type outside these cases still prints its date and time, but with no
              ' type label.
              Select Case LastAssembly.type
                Case OBVEVO.Data.BO.AssemblyType.Committee
                  buf.Append(", комитет кредиторов")
                  If LastAssembly.is_absentee Then
                    buf.Append(" (заочное)")
                  Else
                    buf.Append(" (очное)")
                  End If

                Case OBVEVO.Data.BO.AssemblyType.Workers
                  buf.Append(", собрание работников")
                  If LastAssembly.is_absentee Then
                    buf.Append(" (заочное)")
                  Else
                    buf.Append(" (очное)")
                  End If

                ' Both builder meeting types share one label.
                Case OBVEVO.Data.BO.AssemblyType.Builders, _
                     OBVEVO.Data.BO.AssemblyType.BuilderCreditors
                  buf.Append(", собрание дольщиков")
                  If LastAssembly.is_absentee Then
                    buf.Append(" (заочное)")
                  Else
                    buf.Append(" (очное)")
                  End If

                Case OBVEVO.Data.BO.AssemblyType.Creditors
                  buf.Append(", собрание кредиторов")
                  If LastAssembly.is_absentee Then
                    buf.Append(" (заочное)")
                  Else
                    buf.Append(" (очное)")
                  End If
              End Select
              AppendChildNode(xmlDoc, node, "CreditorMeeting", buf.ToString)
            End If
          Catch ex As Exception
            ' As with the account block, a failure here is logged and the row is kept.
            _log.ErrorFormat("Ошибка при получении данных о следующем собрании кредиторов: {0}", ex)
          End Try
        Next
        ' OpenExcelDocument opens the result under a name built from the current date and time,
        ' not from this template name.
        OpenExcelDocument(xmlDoc, "ManagerProcedureList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка процедур", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "Заседания управляющего"
    ''' <summary>
    ''' Печать заседаний управляющего
    ''' </summary>
    ''' <param name="managerId">Идентификатор управляющего</param>
    ''' <param name="showClosed">Показывать ли закрытые процедуры</param>
    ''' <remarks></remarks>
    Public Shared Sub ManagerAssemblyPrint(ByVal managerId As Guid, ByVal showClosed As Boolean)
      ' Builds a calendar of upcoming dates plus each of the manager's procedures with its
      ' meetings, for the AssemblyList template. The document opens after Finally has restored the
      ' cursor, and any exception reaches the caller.
      Dim xmlDoc As XmlDocument

      Cursor.Current = Cursors.WaitCursor
      Try
        xmlDoc = GeneratorUtil.CreateXmlHeader("")

        Dim root As XmlNode = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)
        ' The document indexer returns the first top-level element named "parameters"; the date
        ' markup is attached to it.
        Dim parametersNode = xmlDoc("parameters")
        ' GetDateXMLList(28) yields 29 dates, today plus the next 28 days, grouped into month
        ' elements.
        XmlUtils.AppendTextNode(xmlDoc, parametersNode, "dates", GetDateXMLList(28), True)

        ' AppendProcedures prepends its element, so the procedures come before the other children
        ' of the document element.
        AppendProcedures(managerId, xmlDoc, showClosed)
      Finally
        Cursor.Current = Cursors.Default
      End Try

      OpenWordDocument(xmlDoc, "AssemblyList")
    End Sub

    ''' <summary>
    ''' Дозапись списка процедур и собраний в xml
    ''' </summary>
    ''' <param name="managerId">Идентификатор управляющего</param>
    ''' <param name="xmlParam">Xml-документ</param>
    ''' <param name="showClosed">Статус процедуры. Показывать ли закрытые</param>
    ''' <remarks></remarks>
    Private Shared Sub AppendProcedures(ByVal managerID As Guid, ByVal xmlParam As XmlDocument, ByVal showClosed As Boolean)
      ' For each procedure returned by GetByManagerId for the showClosed flag, adds a "procedure"
      ' element. Its name attribute reads "debtor name, procedure short name", and it holds one
      ' "assembly" element per meeting.
      Dim mpds As ManagerProcedureDS

      Dim doc As XmlDocument = xmlParam

      mpds = ManagerProcedureBO.GetByManagerId(managerID, showClosed)

      Dim procedures As XmlElement = doc.CreateElement("procedures")

      For Each mgr As ManagerProcedureDS.ManagerProcedureRow In mpds.ManagerProcedure

        Dim procedure As XmlElement = doc.CreateElement("procedure")
        procedure.SetAttribute("name", mgr.d_name & ", " & mgr.p_shortname)
        ' Meetings are fetched separately for each procedure by manproc_id, so the number of
        ' queries grows with the number of procedures.
        Dim assm As AssemblyDS = AssemblyBO.GetByID(mgr.manproc_id)
        For Each asm As AssemblyDS.AssemblyRow In assm.Assembly
          Dim assembly As XmlElement = doc.CreateElement("assembly")
          ' Time and date come from the same meeting timestamp and use the current culture's short
          ' formats.
          assembly.SetAttribute("time", asm.assembly_date.ToShortTimeString())
          assembly.SetAttribute("date", asm.assembly_date.ToShortDateString())
          procedure.AppendChild(assembly)
        Next
        procedures.AppendChild(procedure)
      Next
      ' All procedures are collected in one element first and attached once, as the first child of
      ' the document element.
      doc.DocumentElement.PrependChild(procedures)
    End Sub

    ''' <summary>
    ''' Сформировать новый список дат
    ''' </summary>
    ''' <param name="days">Количество дней в списке</param>
    ''' <returns>Список дат</returns>
    ''' <remarks></remarks>
    Private Shared Function GetDateXMLList(ByVal days As Integer) As String
      ' Builds month and date elements as raw markup text. The first month opens before the loop,
      ' a new month opens whenever a day's month differs from the previous day's, and the last
      ' month closes after the loop.
      Dim strDateXML As New Text.StringBuilder
      Dim Date1 As Date = Date.Today()    'Текущая дата
      Dim Date2 As Date = Date.Today()    'Временная переменная


      'Даты разбиваются по календарным месяцам
      strDateXML.Append("<month name=""")
      ' "MMMM" gives the full month name in the current culture.
      strDateXML.Append(Date1.ToString("MMMM"))
      strDateXML.Append(""">")
      Date2 = Date1
      ' 0 To days is inclusive, so days = 28 produces 29 dates.
      For i As Integer = 0 To days
        ' Date2 holds the previous day, and on the first pass it equals today, so nothing extra
        ' opens. Starting two days before a month ends, the third date closes that month and opens
        ' the next.
        If Date1.Month <> Date2.Month Then
          strDateXML.Append("</month>")
          strDateXML.Append("<month name=""")
          strDateXML.Append(Date1.ToString("MMMM"))
          strDateXML.Append(""">")
        End If
        ' Saturdays and Sundays get holiday="true". Public holidays are not detected.
        If Date1.DayOfWeek = DayOfWeek.Saturday Or Date1.DayOfWeek = DayOfWeek.Sunday Then
          strDateXML.Append("<date holiday=""true"" >")
        Else
          strDateXML.Append("<date>")
        End If
        strDateXML.Append(Date1.ToShortDateString())
        strDateXML.Append("</date>")
        Date2 = Date1
        Date1 = Date1.AddDays(1)
      Next

      strDateXML.Append("</month>")

      Return strDateXML.ToString()
    End Function

#End Region

#Region "Список мероприятий"
    ''' <summary>
    ''' Lists actions with their debtor, procedure, deadline, done flag and priority. It adds a
    ''' document count when both procedure and action IDs are present.
    ''' </summary>
    Public Shared Sub PrintActionList(ByVal rows As IList)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode
      Try
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        For Each rowsRow As ViewDocumentsDS.ViewDocumentsRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("action"))

          AppendChildNode(xmlDoc, node, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))

          If Not rowsRow.Isd_nameNull Then
            AppendChildNode(xmlDoc, node, "d_name", rowsRow.d_name)
          End If
          If Not rowsRow.Isp_shortnameNull Then
            AppendChildNode(xmlDoc, node, "p_name", rowsRow.p_shortname)
          End If
          If Not rowsRow.Isa_nameNull Then
            AppendChildNode(xmlDoc, node, "a_name", rowsRow.a_name)
          End If
          If Not rowsRow.Isa_deadlineNull Then
            ' The deadline, converted by CType, is written under the "a_description" element.
            AppendChildNode(xmlDoc, node, "a_description", CType(rowsRow.a_deadline, String))
          End If
          If Not rowsRow.Isa_doneNull Then
            ' A true done flag prints "Да", a false one "Нет", and a null one nothing.
            AppendChildNode(xmlDoc, node, "DoneText", CType(IIf(rowsRow.a_done, "Да", "Нет"), String))
          End If
          If Not rowsRow.Isa_priorityNull Then
            AppendChildNode(xmlDoc, node, "a_priority", rowsRow.a_priority.ToString())
          End If

          'GALRIRIX-328 Добавлено поле "Количество документов", отражающее количество печатных форм и отчетов, привязанных к мероприятию
          If Not rowsRow.Isprocedure_idNull And Not rowsRow.Isaction_idNull Then
            ' This is one query per listed action, made only when both IDs are present.
            Dim doctab As DocumentDS = DocumentBO.GetDocListByAction(rowsRow.procedure_id, rowsRow.action_id)

            Dim countdocs As Integer = 0
            For Each doc As DocumentDS.DocumentRow In doctab.Document
              If (Not doc.IstypeNull) Then
                ' A document counts when its type is Template or Report, or when its custom flag
                ' is set. A document with a null type is not counted, even if it is custom.
                If doc.type = DBCommon.DocumentType.Template OrElse doc.type = DBCommon.DocumentType.Report OrElse doc.custom Then
                  countdocs += 1
                End If
              End If
            Next

            AppendChildNode(xmlDoc, node, "DocumentCount", countdocs.ToString())
          End If
        Next
        OpenWordDocument(xmlDoc, "ActionList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка мероприятий", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#Region "План мероприятий"
    ''' <summary>
    ''' Reads only the first row of the table, to identify the manager, procedure and debtor; the
    ''' actions come from ViewMngProcActionBO. An empty table still opens the ActionPlan template,
    ''' with no actions and no data block.
    ''' </summary>
    Public Shared Sub PrintActionPlan(ByVal rows As DataTable)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode
      Try
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        If rows.Rows.Count > 0 Then
          Dim row As ViewDocumentsDS.ViewDocumentsRow = rows.Rows(0)

          ' The same three IDs select both the action view and the procedure row, and
          ' ManagerProcedure(0) requires that procedure to exist.
          Dim activateList As ViewMngProcActionDS = ViewMngProcActionBO.GetById(row.manager_id, row.procedure_id, row.deptor_id)

          Dim mngProcedure As ManagerProcedureDS.ManagerProcedureRow = _
               ManagerProcedureBO.GetById(row.manager_id, row.procedure_id, row.deptor_id).ManagerProcedure(0)

          Dim indexRecord As Integer = 1

          For Each act As ViewMngProcActionDS.ViewMngProcActionRow In activateList.ViewMngProcAction

            ' Action(0) requires each listed action to exist; otherwise the exception lands in the
            ' Catch and no plan opens.
            Dim action As ActionDS.ActionRow = ActionBO.GetById(act.action_id).Action(0)
            Dim node As XmlNode
            node = root.AppendChild(xmlDoc.CreateElement("action"))

            ' indexRecord numbers the actions in the order the view returns them, starting at 1.
            AppendChildNode(xmlDoc, node, "RecordNumber", CType(indexRecord, String))
            ' The description is passed through CleanInvalidXmlChars before it goes into CDATA.
            AppendChildNode(xmlDoc, node, "a_name", CleanInvalidXmlChars(action.description))

            Dim strTimes As String = String.Empty
            ' strTimes is empty when passed in, so after the concatenation it equals the deadline
            ' text returned by GetActionDeadline.
            strTimes &= ViewMngProcActionBO.GetActionDeadline(act, mngProcedure, strTimes)
            AppendChildNode(xmlDoc, node, "Deadline_decs", strTimes)

            Dim ActionStatusDS As ActionStatusDS = ActionStatusBO.GetByID(mngProcedure.manproc_id, act.action_id)
            ' Only the first status row is used, and a done date is printed only when that row has
            ' one.
            If ActionStatusDS.ActionStatus.Count > 0 _
              AndAlso Not ActionStatusDS.ActionStatus(0).Isdone_dateNull Then
              AppendChildNode(xmlDoc, node, "DateDone", ActionStatusDS.ActionStatus(0).done_date.ToShortDateString())
            End If

            If Not action.IsrecommendationsNull Then
              AppendChildNode(xmlDoc, node, "Description", action.recommendations)
            End If

            indexRecord += 1
          Next

          ' The procedure-level "data" element is added after all the action elements.
          Dim nodroot As XmlNode = root.AppendChild(xmlDoc.CreateElement("data"))
          Dim debtor As DeptorDS.DeptorRow = DeptorBO.GetById(mngProcedure.deptor_id).Deptor(0)
          AppendChildNode(xmlDoc, nodroot, "d_name", debtor.name)

          Dim debtorAddress As String = Address(debtor.post_index, debtor.region1, debtor.city, debtor.a_address, StringUtils.AddressForm.ФормаА)

          Dim procedure As ProcedureDS.ProcedureRow = ProcedureBO.GetById(mngProcedure.procedure_id).Procedure(0)

          AppendChildNode(xmlDoc, nodroot, "n_manager", procedure.managertitle)
          ' "Решение" is written when the procedure, or its parent, is PropertyRealization or
          ' CompetitiveProceedingsNew; every other procedure gets "Определение".
          If ManagerProcedureBO.DefineParentId(mngProcedure.procedure_id) = GetGuid(ManagerProcedureType.PropertyRealization) _
            OrElse mngProcedure.procedure_id = GetGuid(ManagerProcedureType.PropertyRealization) OrElse _
           ManagerProcedureBO.DefineParentId(mngProcedure.procedure_id) = GetGuid(ManagerProcedureType.CompetitiveProceedingsNew) _
            OrElse mngProcedure.procedure_id = GetGuid(ManagerProcedureType.CompetitiveProceedingsNew) Then

            AppendChildNode(xmlDoc, nodroot, "app_found", "Решение")
          Else
            AppendChildNode(xmlDoc, nodroot, "app_found", "Определение")
          End If
          AppendChildNode(xmlDoc, nodroot, "d_address", debtorAddress)

          AppendChildNode(xmlDoc, nodroot, "p_name", mngProcedure.p_name)

          ' Contact(0) requires the procedure's contact to exist; its lastname is written under
          ' "judges".
          Dim contact As ContactDS.ContactRow = ContactBO.GetById(mngProcedure.contact_id).Contact(0)

          AppendChildNode(xmlDoc, nodroot, "judges", contact.lastname)
          If Not mngProcedure.Isprocedure_startNull Then
            ' CType to String gives the culture's default date text, with the time added when it
            ' is not midnight.
            AppendChildNode(xmlDoc, nodroot, "foundation", CType(mngProcedure.procedure_start, String))
          End If

          'Выводим решение суда о введении процедуры наблюдения
          If Not mngProcedure.Isverdict_def_idNull Then
            AppendChildNode(xmlDoc, nodroot, "verdict", mngProcedure.verdict_def_id)
          End If

          If Not mngProcedure.Isjudge_nameNull Then
            AppendChildNode(xmlDoc, nodroot, "judge", mngProcedure.judge_name)
          End If

          AppendChildNode(xmlDoc, nodroot, "procedure_finish", CType(mngProcedure.procedure_finish, String))

          ' FullName receives the first, middle and last names in that order.
          AppendChildNode(xmlDoc, nodroot, "manager", FullName(mngProcedure.m_firstname, mngProcedure.m_middlename, mngProcedure.m_lastname))
        End If
        OpenWordDocument(xmlDoc, "ActionPlan")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка мероприятий", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub
#End Region

#End Region

#Region "Карточки"

#Region "Должник"

    ''' <summary>
    ''' All content comes from AppendDebtorInfo. The document opens after Finally, so an exception
    ''' reaches the caller and nothing opens.
    ''' </summary>
    Public Shared Sub PrintDeptor(ByVal debtorID As Guid)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode

      Cursor.Current = Cursors.WaitCursor
      Try
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)
        AppendDebtorInfo(xmlDoc, root, debtorID)
      Finally
        Cursor.Current = Cursors.Default
      End Try

      OpenWordDocument(xmlDoc, "Deptor")
    End Sub

    Public Shared Sub PrintDeptorList(ByVal debtorsDS As DeptorDS)
      Cursor.Current = Cursors.WaitCursor
      Try
        Dim xmlDoc As XmlDocument = GeneratorUtil.CreateXmlHeader("")
        Dim root As XmlNode = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)
        Dim list = debtorsDS.Deptor.ToList
        ' The list is sorted by name before numbering, so RecordNumber follows the sorted order
        ' rather than the dataset order.
        list.Sort(New DeptorNameComparer())
        Dim indexRecord As Integer = 1
        For Each rowsRow As DeptorDS.DeptorRow In list
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("deptor"))

          ' A running counter is used here instead of IndexOf, because the numbers must match the
          ' sorted list.
          AppendChildNode(xmlDoc, node, "RecordNumber", CType(indexRecord, String))

          If Not rowsRow.IsnameNull Then
            AppendChildNode(xmlDoc, node, "DeptorFullName", rowsRow.name)
          End If

          If Not rowsRow.IscityNull Then
            AppendChildNode(xmlDoc, node, "SettlementFullName", rowsRow.city)
          End If
          indexRecord += 1
        Next
        ' The name OpenExcelDocument gives the opened file is the same date-stamped one used for
        ' the procedure list.
        OpenExcelDocument(xmlDoc, "DeptorList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка предприятий", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub

    ''' <summary>
    ''' Дозапись сведений о должнике, его счетах, супругах и иждивенцах в xml
    ''' </summary>
    Private Shared Sub AppendDebtorInfo(ByRef xmlDoc As XmlDocument, ByRef root As XmlNode, ByVal debtorID As Guid)
      ' Writes the bank accounts first, then the debtor's fields, using underscore blanks for
      ' missing passport data, then both addresses. Outside the LITE edition it also writes
      ' spouses and dependents. If no debtor row is found, only the bank elements are written.
      Dim deptorData As DeptorDS = DeptorBO.GetById(debtorID)
      Dim accounts As DeptorAccountDS = DeptorAccountBO.GetByDeptorId(debtorID, Nothing)
      Dim deptor As DeptorDS.DeptorRow

      For Each account As DeptorAccountDS.DeptorAccountRow In accounts.DeptorAccount
        ' A bank element is added for every account, but it stays empty when the account has no
        ' bank contact ID.
        Dim bankNode As XmlNode = xmlDoc.CreateElement("bank")
        root.AppendChild(bankNode)
        If Not account.Isaccount_contact_idNull Then
          If Not account.Isbank_fullnameNull Then
            AppendChildNode(xmlDoc, bankNode, "name", account.bank_fullname)
          End If
          If Not account.IsaccountNull Then
            AppendChildNode(xmlDoc, bankNode, "account", account.account)
          End If
          If Not account.Isis_activeNull AndAlso account.is_active Then
            AppendChildNode(xmlDoc, bankNode, "main_account", "Основной")
          End If
          ' A closed account shows "Закрыт" plus its close date if one is known. The blocked text
          ' is used only for accounts that are not closed, and both go into the same close_date
          ' element.
          If account.is_close Then
            Dim closeText As String = "Закрыт"
            If Not account.Isclose_dateNull Then
              closeText = closeText & " " & account.close_date.ToShortDateString()
            End If
            AppendChildNode(xmlDoc, bankNode, "close_date", closeText)
          ElseIf account.is_blocked Then
            Dim blockedText As String = "Заблокирован"
            If Not account.Isblocked_dateNull Then
              blockedText = blockedText & " " & account.blocked_date.ToShortDateString()
            End If
            AppendChildNode(xmlDoc, bankNode, "close_date", blockedText)
          End If
        End If
      Next

      If deptorData.Deptor.Count > 0 Then
        deptor = deptorData.Deptor(0)
        Dim familyDAO As New DebtorFamilyDAO(Data.DB.g_Connection)
        Dim familyMembers As IList(Of DebtorFamilyModel) = familyDAO.GetDebtorFamilyMembersByDebtorId(deptor.deptor_id, Nothing)
        ' Spouses and dependents are both picked out of the single family list loaded just above.
        Dim spouses As IList(Of DebtorFamilyModel) = familyDAO.GetSpousesFromList(familyMembers)
        Dim dependentList As IList(Of DebtorFamilyModel) = familyDAO.GetDependentsFromList(familyMembers)
        ' dependents is a lazy Where query, so Any() and the loop below each re-run the
        ' IsDependent filter.
        Dim dependents As IEnumerable(Of DebtorFamilyModel) = dependentList.Where(Function(member) member.IsDependent)

        If Not deptor.IsinnNull Then
          AppendChildNode(xmlDoc, root, "inn", deptor.inn)
          ' An INN of 12 characters gives debtor_type "1"; any other length, or a missing INN,
          ' gives "0".
          If deptor.inn.ToString().Length = 12 Then
            AppendChildNode(xmlDoc, root, "debtor_type", "1")
          Else
            AppendChildNode(xmlDoc, root, "debtor_type", "0")
          End If
        Else
          AppendChildNode(xmlDoc, root, "debtor_type", "0")
        End If

        If Not deptor.Ispassport_givenNull Then
          AppendChildNode(xmlDoc, root, "passport_given", deptor.passport_given.TrimEnd())
        Else
          ' Missing passport fields become fixed-length underscore blanks, so the printout keeps a
          ' line to fill in by hand.
          AppendChildNode(xmlDoc, root, "passport_given", "____________________________________________")
        End If
        If Not deptor.Ispassport_numberNull Then
          AppendChildNode(xmlDoc, root, "passport_number", deptor.passport_number)
        Else
          AppendChildNode(xmlDoc, root, "passport_number", "____________")
        End If
        If Not deptor.Ispassport_seriesNull Then
          AppendChildNode(xmlDoc, root, "passport_series", deptor.passport_series)
        Else
          AppendChildNode(xmlDoc, root, "passport_series", "____________")
        End If
        If Not deptor.Ispassport_dateNull Then
          ' CStr prints the date in the current culture's format and adds the time only when it is
          ' not midnight.
          AppendChildNode(xmlDoc, root, "passport_date", CStr(deptor.passport_date))
        Else
          AppendChildNode(xmlDoc, root, "passport_date", "__.__.____")
        End If
        If Not deptor.Ispassport_codeNull Then
          AppendChildNode(xmlDoc, root, "passport_code", deptor.passport_code)
        Else
          AppendChildNode(xmlDoc, root, "passport_code", "___-___")
        End If
        If Not deptor.Isdate_birthNull Then
          AppendChildNode(xmlDoc, root, "date_birth", CStr(deptor.date_birth))
        End If
        If Not deptor.Isplace_birthNull Then
          AppendChildNode(xmlDoc, root, "place_birth", deptor.place_birth)
        End If
        If Not deptor.IscelphoneNull Then
          AppendChildNode(xmlDoc, root, "celphone", deptor.celphone)
        End If
        If Not deptor.IsphoneNull Then
          AppendChildNode(xmlDoc, root, "phone", deptor.phone)
        End If
        If Not deptor.IsfaxNull Then
          AppendChildNode(xmlDoc, root, "fax", deptor.fax)
        End If
        If Not deptor.IsemailNull Then
          AppendChildNode(xmlDoc, root, "email", deptor.email)
        End If
        If Not deptor.IskppNull Then
          AppendChildNode(xmlDoc, root, "kpp", deptor.kpp)
        End If
        If Not deptor.IssnilsNull Then
          AppendChildNode(xmlDoc, root, "snils", deptor.snils)
        End If
        If Not deptor.IsemployerNull Then
          AppendChildNode(xmlDoc, root, "employer", deptor.employer.ToString())
        End If
        If Not deptor.IsactivityNull Then
          AppendChildNode(xmlDoc, root, "activity", deptor.activity)
        End If
        If Not deptor.Isphone_codeNull Then
          AppendChildNode(xmlDoc, root, "Phone_Code", deptor.phone_code)
        End If
        If Not deptor.IsogrnNull Then
          AppendChildNode(xmlDoc, root, "ogrn", deptor.ogrn)
        End If
        If Not deptor.IsokvedNull Then
          AppendChildNode(xmlDoc, root, "okved", deptor.okved)
        End If
        If Not deptor.IsokpoNull Then
          AppendChildNode(xmlDoc, root, "okpo", deptor.okpo)
        End If

        'Почтовый адрес
        Dim postPostIndex As String = String.Empty
        ' Each postal part gets its own element only when present, but full_post_address is always
        ' written, with absent parts passed as empty strings.
        If Not deptor.Ispost_index2Null Then
          AppendChildNode(xmlDoc, root, "postPostIndex", deptor.post_index2)
          postPostIndex = deptor.post_index2
        End If
        Dim postRegion As String = String.Empty
        If Not deptor.Isregion2Null Then
          AppendChildNode(xmlDoc, root, "postRegionName", deptor.region2)
          postRegion = deptor.region2
        End If
        Dim postCity As String = String.Empty
        If Not deptor.Iscity2Null Then
          AppendChildNode(xmlDoc, root, "postCity", deptor.city2)
          postCity = deptor.city2
        End If
        Dim postStreet As String = String.Empty
        If Not deptor.Isa_address2Null Then
          AppendChildNode(xmlDoc, root, "postAddress", deptor.a_address2)
          postStreet = deptor.a_address2
        End If
        ' GetFullAddress combines the four postal parts into one text.
        AppendChildNode(xmlDoc, root, "full_post_address", GetFullAddress(postPostIndex, postRegion, postCity, postStreet))

        'Юридический адрес
        Dim legalPostIndex As String = String.Empty
        ' The legal address follows the same pattern, feeding full_address.
        If Not deptor.Ispost_indexNull Then
          AppendChildNode(xmlDoc, root, "Post_Index", deptor.post_index)
          legalPostIndex = deptor.post_index
        End If
        Dim legalRegion As String = String.Empty
        If Not deptor.Isregion1Null Then
          AppendChildNode(xmlDoc, root, "RegionFullName", deptor.region1)
          legalRegion = deptor.region1
        End If
        Dim legalCity As String = String.Empty
        If Not deptor.IscityNull Then
          AppendChildNode(xmlDoc, root, "SettlementFullName", deptor.city)
          legalCity = deptor.city
        End If
        Dim legalStreet As String = String.Empty
        If Not deptor.Isa_addressNull Then
          AppendChildNode(xmlDoc, root, "a_address", deptor.a_address)
          legalStreet = deptor.a_address
        End If
        AppendChildNode(xmlDoc, root, "full_address", GetFullAddress(legalPostIndex, legalRegion, legalCity, legalStreet))

        If Not deptor.IsnameNull Then
          AppendChildNode(xmlDoc, root, "DeptorFullName", deptor.name)
        End If
        ' BossName is always written, whatever GetDeptorManagerName returns for this debtor.
        AppendChildNode(xmlDoc, root, "BossName", DeptorBO.GetDeptorManagerName(debtorID, Nothing, True))

        ' In the LITE edition the user is warned and the method returns here. Family data is
        ' skipped, but the caller still opens the document with everything written so far.
        If Common.Common.g_IsLite Then
          Alert.Warning(Nothing, "Печать информации о супругах и иждивенцах должника для редакции LITE не доступна")
          Return
        End If

        ' The family section, including the has_spouse and has_dependent flags, appears only when
        ' there is at least one spouse or one dependent.
        If spouses.Count <> 0 OrElse dependents.Any() Then
          AppendChildNode(xmlDoc, root, "has_spouse", If(spouses.Count > 0, "1", "0"))

          For Each spouse As DebtorFamilyModel In spouses
            Dim spouseNode As XmlNode = root.AppendChild(xmlDoc.CreateElement("spouse"))
            Dim spouseName As String = FullName(spouse.Firstname, spouse.Middlename, spouse.Lastname)
            AppendChildNode(xmlDoc, spouseNode, "spouse_name", spouseName)

            Dim pastNames As New StringBuilder()
            For Each previous As PrevPersonData In spouse.PreviousData
              ' AppendLine puts each previous name on its own line and leaves a trailing line
              ' break after the last one.
              pastNames.AppendLine(FullName(previous.FirstName, previous.MiddleName, previous.LastName))
            Next
            AppendChildNode(xmlDoc, spouseNode, "spouse_past_name", pastNames.ToString())

            If Not String.IsNullOrEmpty(spouse.INN) Then
              AppendChildNode(xmlDoc, spouseNode, "spouse_inn", spouse.INN)
            End If
            If Not String.IsNullOrEmpty(spouse.SNILS) Then
              AppendChildNode(xmlDoc, spouseNode, "spouse_snils", spouse.SNILS)
            End If

            ' Passport blanks are written only when a passport object exists; a spouse without one
            ' gets no passport elements at all.
            If spouse.Passport IsNot Nothing Then
              If Not String.IsNullOrEmpty(spouse.Passport.Number) Then
                AppendChildNode(xmlDoc, spouseNode, "spouse_passport_number", spouse.Passport.Number)
              Else
                AppendChildNode(xmlDoc, spouseNode, "spouse_passport_number", "______")
              End If
              If Not String.IsNullOrEmpty(spouse.Passport.Serial) Then
                AppendChildNode(xmlDoc, spouseNode, "spouse_passport_series", spouse.Passport.Serial)
              Else
                AppendChildNode(xmlDoc, spouseNode, "spouse_passport_series", "____")
              End If
              If spouse.Passport.GivenDate.HasValue Then
                ' Spouse dates use a fixed dd.MM.yyyy pattern, unlike the culture-dependent CStr
                ' used for the debtor's own dates.
                AppendChildNode(xmlDoc, spouseNode, "spouse_passport_date", spouse.Passport.GivenDate.Value.ToString("dd.MM.yyyy"))
              Else
                AppendChildNode(xmlDoc, spouseNode, "spouse_passport_date", "__.__.____")
              End If
              If Not String.IsNullOrEmpty(spouse.Passport.GivenBy) Then
                AppendChildNode(xmlDoc, spouseNode, "spouse_passport_given", spouse.Passport.GivenBy.TrimEnd())
              Else
                AppendChildNode(xmlDoc, spouseNode, "spouse_passport_given", "____________________________________________")
              End If
              If Not String.IsNullOrEmpty(spouse.Passport.GivenCode) Then
                AppendChildNode(xmlDoc, spouseNode, "spouse_passport_code", spouse.Passport.GivenCode)
              Else
                AppendChildNode(xmlDoc, spouseNode, "spouse_passport_code", "___-___")
              End If
            End If

            If spouse.Passport IsNot Nothing AndAlso spouse.Passport.BirthDate.HasValue Then
              AppendChildNode(xmlDoc, spouseNode, "spouse_date_birth", spouse.Passport.BirthDate.Value.ToString("dd.MM.yyyy"))
            End If
            If spouse.Passport IsNot Nothing AndAlso Not String.IsNullOrEmpty(spouse.Passport.BirthPlace) Then
              AppendChildNode(xmlDoc, spouseNode, "spouse_place_birth", spouse.Passport.BirthPlace)
            End If

            Dim spouseAddress As String = Address(spouse.PostIndex, spouse.Region, spouse.City, spouse.AAddress, StringUtils.AddressForm.ФормаА)
            If Not String.IsNullOrWhiteSpace(spouseAddress) Then
              AppendChildNode(xmlDoc, spouseNode, "spouse_full_address", spouseAddress)
            End If

            ' TryGetValue leaves Nothing for a missing certificate. A missing divorce certificate
            ' is then replaced with an empty one, so the divorce field reads below need no null
            ' check.
            Dim marriage As CertificateInfo = Nothing
            spouse.Certificates.TryGetValue(CertificateType.Marriage, marriage)
            Dim divorce As CertificateInfo = Nothing
            spouse.Certificates.TryGetValue(CertificateType.Divorce, divorce)
            If divorce Is Nothing Then
              divorce = New CertificateInfo(CertificateType.Divorce)
            End If

            ' With a dated marriage certificate, marriage_date comes from it and is_divorced is
            ' "0". Otherwise the divorce date, or a blank, fills marriage_date and is_divorced is
            ' "1", so a spouse with no certificates at all is printed as divorced.
            Dim hasMarriage As Boolean = marriage IsNot Nothing AndAlso marriage.Date.HasValue
            If hasMarriage Then
              AppendChildNode(xmlDoc, spouseNode, "marriage_date", marriage.Date.Value.ToString("dd.MM.yyyy"))
              AppendChildNode(xmlDoc, spouseNode, "is_divorced", "0")
            Else
              If divorce IsNot Nothing AndAlso divorce.Date.HasValue Then
                AppendChildNode(xmlDoc, spouseNode, "marriage_date", divorce.Date.Value.ToString("dd.MM.yyyy"))
              Else
                AppendChildNode(xmlDoc, spouseNode, "marriage_date", "__.__.____")
              End If
              AppendChildNode(xmlDoc, spouseNode, "is_divorced", "1")
            End If

            ' Series, number and issuer come from the same certificate that supplied the date
            ' above, and each is written only when it is non-empty.
            If hasMarriage Then
              If Not String.IsNullOrEmpty(marriage.Serial) Then
                AppendChildNode(xmlDoc, spouseNode, "marriage_series", marriage.Serial)
              End If
              If Not String.IsNullOrEmpty(marriage.Number) Then
                AppendChildNode(xmlDoc, spouseNode, "marriage_number", marriage.Number)
              End If
              If Not String.IsNullOrEmpty(marriage.GivenBy) Then
                AppendChildNode(xmlDoc, spouseNode, "marriage_given", marriage.GivenBy)
              End If
            Else
              If Not String.IsNullOrEmpty(divorce.Serial) Then
                AppendChildNode(xmlDoc, spouseNode, "marriage_series", divorce.Serial)
              End If
              If Not String.IsNullOrEmpty(divorce.Number) Then
                AppendChildNode(xmlDoc, spouseNode, "marriage_number", divorce.Number)
              End If
              If Not String.IsNullOrEmpty(divorce.GivenBy) Then
                AppendChildNode(xmlDoc, spouseNode, "marriage_given", divorce.GivenBy)
              End If
            End If

            If spouse.MarriageContracts IsNot Nothing AndAlso spouse.MarriageContracts.Count > 0 Then
              ' Only the first marriage contract is printed, even when the spouse has several.
              Dim contract As MarriageContract = spouse.MarriageContracts(0)
              If Not String.IsNullOrEmpty(contract.Name) Then
                AppendChildNode(xmlDoc, spouseNode, "contract_name", contract.Name)
              End If
              If contract.Date.HasValue Then
                AppendChildNode(xmlDoc, spouseNode, "contract_date", contract.Date.Value.ToString("dd.MM.yyyy"))
              End If
              If Not String.IsNullOrEmpty(contract.Number) Then
                AppendChildNode(xmlDoc, spouseNode, "contract_number", contract.Number)
              End If
            End If
          Next

          ' This flag is written only inside the family section, so it never appears when there
          ' are no spouses and no dependents.
          AppendChildNode(xmlDoc, root, "has_dependent", If(dependents.Any(), "1", "0"))
          For Each dependent As DebtorFamilyModel In dependents
            Dim dependentNode As XmlNode = root.AppendChild(xmlDoc.CreateElement("dependent"))
            Dim dependentName As String = FullName(dependent.Firstname, dependent.Middlename, dependent.Lastname)
            AppendChildNode(xmlDoc, dependentNode, "dependent_name", dependentName)
            ' Like the spouse block, the birth date is written only when the passport and its
            ' birth date are present.
            If dependent.Passport IsNot Nothing AndAlso dependent.Passport.BirthDate.HasValue Then
              AppendChildNode(xmlDoc, dependentNode, "dependent_birthday", CStr(dependent.Passport.BirthDate.Value))
            End If
          Next
        End If
      End If
    End Sub

#End Region

#Region "Кредитор"

    ''' <summary>
    ''' Prints one creditor card. Missing fields are left out rather than blanked, and the document
    ''' opens after Finally, so an exception reaches the caller.
    ''' </summary>
    Public Shared Sub PrintCreditor(ByVal CreditorID As Guid)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode
      Dim contactData As ContactDS
      Dim Contact As ContactDS.ContactRow
      Dim ContactBank As ContactDS
      Dim BankContact As ContactDS.ContactRow

      Cursor.Current = Cursors.WaitCursor
      Try
        contactData = ContactBO.GetById(CreditorID)
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)
        If contactData.Contact.Count > 0 Then
          Contact = contactData.Contact(0)

          If Not Contact.IslastnameNull Then
            ' GetFullName is called only when lastname is present.
            AppendChildNode(xmlDoc, root, "CreditorFullName", ContactBO.GetFullName(Contact))
          End If

          If Not Contact.IsdirectorNull Then
            AppendChildNode(xmlDoc, root, "Director", Contact.director)
          End If

          ' type_id is compared with the GUID of the Person contact type; any other type is
          ' labelled as an organisation.
          If Contact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Person) Then
            AppendChildNode(xmlDoc, root, "type", "Кредитор — физическое лицо")
          Else
            AppendChildNode(xmlDoc, root, "type", "Кредитор — организация")
          End If

          If Not Contact.IsinnNull Then
            AppendChildNode(xmlDoc, root, "inn", Contact.inn)
          End If

          If Not Contact.Ispost_indexNull Then
            AppendChildNode(xmlDoc, root, "Post_Index", Contact.post_index)
          End If

          If Not Contact.Isregion1Null Then
            AppendChildNode(xmlDoc, root, "RegionFullName", Contact.region1)
          End If

          If Not Contact.IscityNull Then
            AppendChildNode(xmlDoc, root, "SettlementFullName", Contact.city)
          End If

          If Not Contact.Isa_addressNull Then
            AppendChildNode(xmlDoc, root, "a_address", Contact.a_address)
          End If

          If Not Contact.IsphoneNull Then
            AppendChildNode(xmlDoc, root, "phone", Contact.phone)
          End If

          If Not Contact.IsfaxNull Then
            AppendChildNode(xmlDoc, root, "fax", Contact.fax)
          End If

          If Not Contact.IscelphoneNull Then
            AppendChildNode(xmlDoc, root, "celphone", Contact.celphone)
          End If

          ' The passport line is written only when series, number and issuer are all present, in
          ' the form "серия S, № N, выдан G".
          If Not Contact.Ispassport_givenNull AndAlso _
             Not Contact.Ispassport_numberNull AndAlso _
             Not Contact.Ispassport_seriesNull Then

            AppendChildNode(xmlDoc, root, "Passport", _
                            "серия " + Contact.passport_series + ", № " + _
                            Contact.passport_number + ", выдан " + Contact.passport_given)
          End If

          If Not Contact.IsdescriptionNull Then
            AppendChildNode(xmlDoc, root, "Description", Contact.description)
          End If

          '--- Фактический адрес

          If Not Contact.Ispost_index2Null Then
            AppendChildNode(xmlDoc, root, "Post_Index2", Contact.post_index2)
          End If

          If Not Contact.Isregion2Null Then
            AppendChildNode(xmlDoc, root, "RegionFullName2", Contact.region2)
          End If

          If Not Contact.Iscity2Null Then
            AppendChildNode(xmlDoc, root, "SettlementFullName2", Contact.city2)
          End If

          If Not Contact.Isa_address2Null Then
            AppendChildNode(xmlDoc, root, "a_address2", Contact.a_address2)
          End If

          'GALRIRIX-488
          If Not Contact.Isaccount_contact_idNull Then
            ' The bank comes from a second contact lookup. The account number is written only when
            ' that bank contact exists, even though the number is stored on the creditor row.
            ContactBank = ContactBO.GetById(Contact.account_contact_id)
            If ContactBank.Contact.Count > 0 Then
              BankContact = ContactBank.Contact(0)
              AppendChildNode(xmlDoc, root, "Bank", BankContact.ContactFullName)
              If Not Contact.Isbank_schetNull Then
                AppendChildNode(xmlDoc, root, "AccountNo", Contact.bank_schet)
              End If
            End If
          End If


        End If 'Contact.Count>0

      Finally
        Cursor.Current = Cursors.Default
      End Try

      OpenWordDocument(xmlDoc, "Creditor")
    End Sub

#End Region

#Region "Контакт"

    ''' <summary>
    ''' Prints one contact card. Its "Bank" line depends on the contact's type, and the bank detail
    ''' fields follow.
    ''' </summary>
    Public Shared Sub PrintContact(ByVal ContactID As Guid)
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode
      Dim contactData As ContactDS
      Dim Contact As ContactDS.ContactRow
      Dim ContactType As ContactTypeDS

      Cursor.Current = Cursors.WaitCursor
      Try
        contactData = ContactBO.GetById(ContactID)
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)
        If contactData.Contact.Count > 0 Then
          Contact = contactData.Contact(0)
          ' The type row decides how firstname and middlename are read in the "Bank" line below.
          ContactType = ContactTypeBO.GetById(Contact.type_id)

          If Not Contact.IsContactFullNameNull Then
            AppendChildNode(xmlDoc, root, "ContactFullName", Contact.ContactFullName)
          End If

          If Not Contact.IsContactTypeNameNull Then
            AppendChildNode(xmlDoc, root, "ContactTypeName", Contact.ContactTypeName)
          End If
          ' No "Bank" element is written when the type row is missing. Otherwise bank-type
          ' contacts show firstname as the BIK and middlename as the correspondent account,
          ' tax-type contacts show firstname as a code, and all others get an empty element.
          If ContactType.ContactType.Count > 0 Then
            If ContactType.ContactType(0).bank AndAlso Not Contact.IsfirstnameNull AndAlso Not Contact.IsmiddlenameNull Then
              AppendChildNode(xmlDoc, root, "Bank", "БИК: " + Contact.firstname + " Кор. счёт: " + Contact.middlename)
            ElseIf ContactType.ContactType(0).tax AndAlso Not Contact.IsfirstnameNull Then
              AppendChildNode(xmlDoc, root, "Bank", "Код: " + Contact.firstname)
            Else
              AppendChildNode(xmlDoc, root, "Bank", "")
            End If
          End If

          If Not Contact.Isbank_bikNull Then
            AppendChildNode(xmlDoc, root, "bank_bik", Contact.bank_bik)
          End If
          If Not Contact.Isbank_korrschetNull Then
            AppendChildNode(xmlDoc, root, "bank_korrschet", Contact.bank_korrschet)
          End If
          If Not Contact.Isbank_nameNull Then
            AppendChildNode(xmlDoc, root, "bank_name", Contact.bank_name)
          End If
          If Not Contact.Isbank_schetNull Then
            AppendChildNode(xmlDoc, root, "bank_schet", Contact.bank_schet)
          End If
          If Not Contact.Isbank_licschetNull Then
            AppendChildNode(xmlDoc, root, "bank_licschet", Contact.bank_licschet)
          End If


          If Not Contact.IsinnNull Then
            AppendChildNode(xmlDoc, root, "inn", Contact.inn)
          End If

          If Not Contact.IskppNull Then
            AppendChildNode(xmlDoc, root, "kpp", Contact.kpp)
          End If

          If Not Contact.Ispost_indexNull Then
            AppendChildNode(xmlDoc, root, "Post_Index", Contact.post_index)
          End If

          If Not Contact.Isregion1Null Then
            AppendChildNode(xmlDoc, root, "RegionFullName", Contact.region1)
          End If

          If Not Contact.IscityNull Then
            AppendChildNode(xmlDoc, root, "SettlementFullName", Contact.city)
          End If

          If Not Contact.Isa_addressNull Then
            AppendChildNode(xmlDoc, root, "a_address", Contact.a_address)
          End If

          If Not Contact.Isphone_codeNull Then
            AppendChildNode(xmlDoc, root, "Phone_Code", Contact.phone_code)
          End If
          If Not Contact.IsphoneNull Then
            AppendChildNode(xmlDoc, root, "phone", Contact.phone)
          End If

          If Not Contact.IsfaxNull Then
            AppendChildNode(xmlDoc, root, "fax", Contact.fax)
          End If

          If Not Contact.IscelphoneNull Then
            AppendChildNode(xmlDoc, root, "celphone", Contact.celphone)
          End If

          If Not Contact.IsdescriptionNull Then
            AppendChildNode(xmlDoc, root, "description", Contact.description)
          End If

        End If 'Contact.Count>0

      Finally
        Cursor.Current = Cursors.Default
      End Try

      OpenWordDocument(xmlDoc, "Contact")
    End Sub

#End Region

#End Region


    ''' <summary>
    ''' Список заявок аналитикса
    ''' </summary>
    ''' <param name="rows">Данные для отчета</param>
    ''' <remarks></remarks>
    Public Shared Sub PrintAnalyticsList(ByVal rows As IList)
      ' Lists analytics requests, turning stored type and status codes into readable descriptions.
      Dim xmlDoc As XmlDocument
      Dim root As XmlNode
      Try
        Cursor.Current = Cursors.WaitCursor
        xmlDoc = GeneratorUtil.CreateXmlHeader("")
        root = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        For Each rowsRow As AnalyticsQueryDS.AnalyticsQueryRow In rows
          Dim node As XmlNode
          node = root.AppendChild(xmlDoc.CreateElement("analytics"))

          AppendChildNode(xmlDoc, node, "RecordNumber", CType(rows.IndexOf(rowsRow) + 1, String))
          ' The code is looked up against the description attributes of the TypeRequest enum; the
          ' status below uses StatusRequest the same way.
          AppendChildNode(xmlDoc, node, "type", Common.CS.DataMap.CodeAndDescriptionAttribute.GetDescriptionByCode(rowsRow.type, GetType(OBVEVO.UIBase.TypeRequest)))

          If Not rowsRow.IsnameNull Then
            AppendChildNode(xmlDoc, node, "name", rowsRow.name)
          End If
          If Not rowsRow.IsinnNull Then
            AppendChildNode(xmlDoc, node, "inn", rowsRow.inn)
          End If
          If Not rowsRow.IsogrnNull Then
            AppendChildNode(xmlDoc, node, "ogrn", rowsRow.ogrn)
          End If
          If Not rowsRow.IsstatusNull Then
            AppendChildNode(xmlDoc, node, "status", Common.CS.DataMap.CodeAndDescriptionAttribute.GetDescriptionByCode(CType(rowsRow.status, String), GetType(StatusRequest)))
          End If
          If Not rowsRow.Isdate_startNull Then
            ' ToString() with no format gives the culture's default date and time text.
            AppendChildNode(xmlDoc, node, "date_start", rowsRow.date_start.ToString())
          End If
          If Not rowsRow.Isdate_completeNull Then
            AppendChildNode(xmlDoc, node, "date_complete", rowsRow.date_complete.ToString())
          End If
        Next

        OpenWordDocument(xmlDoc, "AnalyticsList")

      Catch ex As Exception
        Alert.Error("Ошибка при печати списка Аналитикса", ex)
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub

#Region "Реестры корреспонденции"

    ''' <summary>
    ''' Печать реестра почтовых отправлений
    ''' </summary>
    Public Shared Sub PrintMailRegistry(ByVal manProcID As Guid, ByVal mailRegistryRow As MailRegistryDS.MailRegistryRow, ByVal sortBy As String, ByVal registryTemplatename As String, ByVal fileName As String, ByVal save As Boolean, ByVal authorID As Guid, ByVal extension As String)
      ' Prints a postal registry for one procedure. It writes header and footer fields, one
      ' "reestr" element per mail item, the range of outgoing numbers, and the item count as a
      ' number and in words. It then saves to a chosen file or opens the result directly.
      Cursor.Current = Cursors.WaitCursor
      Try
        Dim managerName As String = String.Empty
        Dim managerTitle As String = String.Empty
        Dim footerDeptor As String = String.Empty
        Dim firstHeader As String = String.Empty
        Dim secondHeader As String = String.Empty
        Dim recordNumber As Integer = 1

        ' ManagerProcedure(0) requires the procedure to exist, and it is read before the
        ' empty-registry check.
        Dim mngProcedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcID).ManagerProcedure(0)
        Dim mailOutData As MailOutDS = MailOutBO.GetMailByMailRegistryID(manProcID, mailRegistryRow.registry_id)
        ' With no mail in the registry, the user is warned and nothing is built.
        If mailOutData.MailOut.Count = 0 Then
          Alert.Warning(Nothing, "Реестр пуст.")
          Cursor.Current = Cursors.Default
          Return
        End If

        Dim deptorData As DeptorDS = DeptorBO.GetById(mngProcedure.deptor_id)
        Dim managerData As ManagerDS = ManagerBO.GetById(mngProcedure.manager_id)
        Dim procedureData As ProcedureDS = ProcedureBO.GetById(mngProcedure.procedure_id, Nothing, Nothing)
        If procedureData.Procedure.Count > 0 Then
          managerTitle = procedureData.Procedure(0).managertitle
        End If
        If deptorData.Deptor.Count > 0 Then
          Dim deptor As DeptorDS.DeptorRow = deptorData.Deptor(0)
          ' A physical-person debtor appears in the footer as a full name in the genitive case;
          ' any other debtor uses its trimmed name. The header always uses the trimmed name.
          If DeptorBO.IsPhysical(deptor) Then
            footerDeptor = DeclensionUtils.GetFullName(DebtorDeclension.GetNameDeclension(deptor, Nothing, Nothing), Domain.Declension.Padezh.Genitive)
          Else
            footerDeptor = deptor.name.Trim()
          End If
          firstHeader = deptor.name.Trim()
        End If
        If managerData.Manager.Count > 0 Then
          ' Trim removes only the outer spaces, so a missing middle name leaves no trailing space.
          managerName = Trim(managerData.Manager(0).lastname & " " & managerData.Manager(0).firstname & " " & managerData.Manager(0).middlename)
        End If

        Dim xmlDoc As XmlDocument = GeneratorUtil.CreateXmlHeader("")
        Dim root As XmlNode = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)

        If Not mailRegistryRow.Issend_dateNull Then
          secondHeader = secondHeader & "от " & mailRegistryRow.send_date.ToShortDateString()
          AppendChildNode(xmlDoc, root, "SendDate", mailRegistryRow.send_date.ToShortDateString())
        End If
        AppendChildNode(xmlDoc, root, "ReestrNumber", mailRegistryRow.registry_number)
        AppendChildNode(xmlDoc, root, "FirstHeader", firstHeader)
        AppendChildNode(xmlDoc, root, "ManagerTitle", managerTitle)
        AppendChildNode(xmlDoc, root, "FooterDeptor", footerDeptor)
        AppendChildNode(xmlDoc, root, "FooterManager", managerName)

        ' These start values lie outside any real number, so the first numbered row replaces both,
        ' and an unchanged pair means no row had a numeric number.
        Dim minMailNo As Long = Long.MaxValue
        Dim maxMailNo As Long = Long.MinValue
        Dim maxMailNumber As String = ""
        Dim minMailNumber As String = ""

        For Each mailRow As MailOutDS.MailOutRow In mailOutData.MailOut
          ' _mail_no stores the numeric form of mail_number so that DataTable.Select can sort by
          ' value: "10" comes after "9", not between "1" and "2" as it would in text order.
          If Not mailRow.Ismail_numberNull Then mailRow._mail_no = Common.CS.StringUtil.CastStrToLong(mailRow.mail_number)
        Next

        ' An empty sortBy falls back to that numeric order.
        If sortBy = String.Empty Then
          sortBy = "_mail_no"
        End If

        ' Select with an empty filter returns every row, ordered by the sort expression.
        For Each mailRow As MailOutDS.MailOutRow In mailOutData.MailOut.Select("", sortBy)
          Dim node As XmlNode = root.AppendChild(xmlDoc.CreateElement("reestr"))
          AppendChildNode(xmlDoc, node, "RecordNumber", recordNumber.ToString())
          AppendChildNode(xmlDoc, node, "DocumentName", mailRow.document_name)
          AppendChildNode(xmlDoc, node, "post_track_number", mailRow.post_track_number)
          If Not mailRow.IssenderNull Then
            AppendChildNode(xmlDoc, node, "sender", mailRow.sender)
          End If
          If Not mailRow.Ismail_numberNull Then
            AppendChildNode(xmlDoc, node, "mail_number", mailRow.mail_number)
          End If
          If Not mailRow.Issender_addressNull Then
            AppendChildNode(xmlDoc, node, "sender_address", mailRow.sender_address)
          End If
          If Not mailRow.IsweightNull Then
            ' Weight is divided by 1000 and printed with invariant culture, so 1250 becomes "1.25"
            ' whatever the user's locale.
            AppendChildNode(xmlDoc, node, "weight", (mailRow.weight / 1000).ToString(CultureInfo.InvariantCulture))
          End If
          If Not mailRow.Isrussian_post_commentNull Then
            AppendChildNode(xmlDoc, node, "russian_post_comment", mailRow.russian_post_comment)
          End If
          ' The minimum and maximum are compared as numbers but stored as the original text. Rows
          ' whose _mail_no is null do not take part.
          If Not mailRow.Is_mail_noNull AndAlso minMailNo > mailRow._mail_no Then
            minMailNo = mailRow._mail_no
            minMailNumber = mailRow.mail_number
          End If
          If Not mailRow.Is_mail_noNull AndAlso maxMailNo < mailRow._mail_no Then
            maxMailNo = mailRow._mail_no
            maxMailNumber = mailRow.mail_number
          End If
          recordNumber += 1
        Next

        ' Header example: "от 01.02.2024 исх. № 7 &#151 12". If only one distinct number exists,
        ' just that number is printed. If no number converted, the text ends after "№". Inside
        ' CDATA, "&#151" stays as literal characters.
        secondHeader &= " исх. № "
        ' Both bounds must have moved from their start values before any number is added to the
        ' header.
        If maxMailNo > Long.MinValue AndAlso minMailNo < Long.MaxValue Then
          secondHeader &= minMailNumber
          If minMailNo < maxMailNo Then
            secondHeader = secondHeader & " &#151 " & maxMailNumber
          End If
        End If
        AppendChildNode(xmlDoc, root, "SecondHeader", secondHeader)

        Dim countText As New StringBuilder()
        ' recordNumber - 1 equals the number of printed rows. Число.Пропись writes that count in
        ' words, with feminine gender, into the builder; three rows give "3 (" followed by the
        ' words and ")".
        countText = Число.Пропись(CDec(recordNumber - 1), РодЧисло.Женский, countText)
        AppendChildNode(xmlDoc, root, "ItemCount", String.Format("{0} ({1})", recordNumber - 1, countText.ToString()))
        ' Like the header lookup above, Deptor(0) is read only when the debtor row exists.
        If deptorData.Deptor.Count > 0 Then AppendChildNode(xmlDoc, root, "PostIndex", deptorData.Deptor(0).post_index)

        ' NormalizeFileName prepares the suggested name before it is offered for saving.
        Dim targetFileName As String = Util.NormalizeFileName(fileName)
        If save Then
          ' A False result from SelectFileName, such as a cancelled dialog, ends the method
          ' without opening anything.
          If Not FM.CommonFM.SelectFileName(mngProcedure.manager_id, mngProcedure.procedure_id, mngProcedure.deptor_id, Guid.Empty, targetFileName, targetFileName, "Корреспонденция", extension) Then
            Return
          End If
          ' The test is case-insensitive: "Реестр" with extension "xls" becomes "Реестр.xls",
          ' while "a.XLS" is left as it is.
          If Not targetFileName.ToLower().EndsWith("." & extension) Then
            targetFileName = targetFileName & "." & extension
          End If
        Else
          ' An empty name is passed when the file is not saved.
          targetFileName = String.Empty
        End If

        ' Only the exact extension "xls" goes to Excel; every other value goes to the Word path
        ' with the same template.
        If extension = "xls" Then
          OpenExcelDocument(xmlDoc, registryTemplatename, targetFileName)
        Else
          OpenWordDocument(xmlDoc, registryTemplatename, targetFileName)
        End If
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub

    ''' <summary>
    ''' Печать реестра исходящей корреспонденции
    ''' </summary>
    Public Shared Sub PrintReestr(ByVal manProcID As Guid, ByVal mailRegistryID As Guid, ByVal sortBy As String, ByVal ReestrNo As String, ByVal ReestrTemplate As String, ByVal FileName As String, ByVal save As Boolean, ByVal AuthorID As Guid, ByVal extension As String)
      ' Same output as PrintMailRegistry, except that the registry is looked up by ID and its
      ' number comes from ReestrNo. The trimmed debtor name is used in both header and footer, and
      ' no track number or weight is written.
      Cursor.Current = Cursors.WaitCursor
      Try
        Dim mngProcedure As ManagerProcedureDS.ManagerProcedureRow = ManagerProcedureBO.GetByManProcId(manProcID).ManagerProcedure(0)
        Dim managerName As String = String.Empty
        Dim managerTitle As String = String.Empty
        Dim deptorName As String = String.Empty
        Dim secondHeader As String = String.Empty

        Dim registryData As MailRegistryDS = MailRegistryBO.GetById(manProcID, mailRegistryID)
        ' This checks that the registry row exists, not that it has mail, so an empty registry
        ' prints with a count of zero.
        If registryData.MailRegistry.Count = 0 Then
          Cursor.Current = Cursors.Default
          Alert.Warning(Nothing, "Реестр пуст.")
          Return
        End If

        Dim procedureData As ProcedureDS = ProcedureBO.GetById(mngProcedure.procedure_id, Nothing, Nothing)
        If procedureData.Procedure.Count > 0 Then
          managerTitle = procedureData.Procedure(0).managertitle
        End If
        Dim deptorData As DeptorDS = DeptorBO.GetById(mngProcedure.deptor_id)
        If deptorData.Deptor.Count > 0 Then
          deptorName = deptorData.Deptor(0).name.Trim()
        End If
        Dim managerData As ManagerDS = ManagerBO.GetById(mngProcedure.manager_id)
        If managerData.Manager.Count > 0 Then
          managerName = Trim(managerData.Manager(0).lastname & " " & managerData.Manager(0).firstname & " " & managerData.Manager(0).middlename)
        End If

        Dim xmlDoc As XmlDocument = GeneratorUtil.CreateXmlHeader("")
        Dim root As XmlNode = GeneratorUtil.GetXmlHeaderRoot(xmlDoc)
        Dim registryRow As MailRegistryDS.MailRegistryRow = registryData.MailRegistry(0)

        If Not registryRow.Issend_dateNull Then
          secondHeader = secondHeader & "от " & registryRow.send_date.ToShortDateString()
          AppendChildNode(xmlDoc, root, "SendDate", registryRow.send_date.ToShortDateString())
        End If
        AppendChildNode(xmlDoc, root, "ReestrNumber", ReestrNo)
        AppendChildNode(xmlDoc, root, "FirstHeader", deptorName)
        AppendChildNode(xmlDoc, root, "ManagerTitle", managerTitle)
        AppendChildNode(xmlDoc, root, "FooterDeptor", deptorName)
        AppendChildNode(xmlDoc, root, "FooterManager", managerName)

        Dim minMailNo As Long = Long.MaxValue
        Dim maxMailNo As Long = Long.MinValue
        Dim maxMailNumber As String = ""
        Dim minMailNumber As String = ""

        ' The mail is fetched with the procedure row's manproc_id and the same registry ID.
        Dim mailOutData As MailOutDS = MailOutBO.GetMailByMailRegistryID(mngProcedure.manproc_id, mailRegistryID)
        For Each mailRow As MailOutDS.MailOutRow In mailOutData.MailOut
          If Not mailRow.Ismail_numberNull Then mailRow._mail_no = Common.CS.StringUtil.CastStrToLong(mailRow.mail_number)
        Next

        Dim recordNumber As Integer = 1
        ' sortBy is used exactly as given here; this method has no empty-value fallback to
        ' _mail_no.
        For Each mailRow As MailOutDS.MailOutRow In mailOutData.MailOut.Select("", sortBy)
          Dim node As XmlNode = root.AppendChild(xmlDoc.CreateElement("reestr"))
          AppendChildNode(xmlDoc, node, "RecordNumber", recordNumber.ToString())
          AppendChildNode(xmlDoc, node, "DocumentName", mailRow.document_name)
          If Not mailRow.IssenderNull Then
            AppendChildNode(xmlDoc, node, "sender", mailRow.sender)
          End If
          If Not mailRow.Ismail_numberNull Then
            AppendChildNode(xmlDoc, node, "mail_number", mailRow.mail_number)
          End If
          If Not mailRow.Issender_addressNull Then
            AppendChildNode(xmlDoc, node, "sender_address", mailRow.sender_address)
          End If
          If Not mailRow.Is_mail_noNull AndAlso minMailNo > mailRow._mail_no Then
            minMailNo = mailRow._mail_no
            minMailNumber = mailRow.mail_number
          End If
          If Not mailRow.Is_mail_noNull AndAlso maxMailNo < mailRow._mail_no Then
            maxMailNo = mailRow._mail_no
            maxMailNumber = mailRow.mail_number
          End If
          recordNumber += 1
        Next

        secondHeader &= " исх. № "
        ' This uses the same header range logic as PrintMailRegistry: the lowest number alone, or
        ' lowest and highest when they differ.
        If maxMailNo > Long.MinValue AndAlso minMailNo < Long.MaxValue Then
          secondHeader &= minMailNumber
          If minMailNo < maxMailNo Then
            secondHeader = secondHeader & " &#151 " & maxMailNumber
          End If
        End If
        AppendChildNode(xmlDoc, root, "SecondHeader", secondHeader)

        Dim countText As New StringBuilder()
        countText = Число.Пропись(CDec(recordNumber - 1), РодЧисло.Женский, countText)
        AppendChildNode(xmlDoc, root, "ItemCount", String.Format("{0} ({1})", recordNumber - 1, countText.ToString()))
        If deptorData.Deptor.Count > 0 Then AppendChildNode(xmlDoc, root, "PostIndex", deptorData.Deptor(0).post_index)

        Dim targetFileName As String = Util.NormalizeFileName(FileName)
        If save Then
          If Not FM.CommonFM.SelectFileName(mngProcedure.manager_id, mngProcedure.procedure_id, mngProcedure.deptor_id, Guid.Empty, targetFileName, targetFileName, "Корреспонденция", extension) Then
            Return
          End If
          If Not targetFileName.ToLower().EndsWith("." & extension) Then
            targetFileName = targetFileName & "." & extension
          End If
        Else
          targetFileName = String.Empty
        End If

        If extension = "xls" Then
          OpenExcelDocument(xmlDoc, ReestrTemplate, targetFileName)
        Else
          OpenWordDocument(xmlDoc, ReestrTemplate, targetFileName)
        End If
      Finally
        Cursor.Current = Cursors.Default
      End Try
    End Sub

#End Region

#Region "Формирование документов"

    ''' <summary>
    ''' Преобразование xml по шаблону отчета (xslt)
    ''' </summary>
    Private Shared Function TransformXml(ByVal xmlDoc As XmlDocument, ByVal templateName As String, Optional ByVal fileName As String = "") As MemoryStream
      ' Resolves and applies an XSLT template, returning the output in a MemoryStream. It returns
      ' Nothing after a warning when the template file does not exist, and both openers then skip
      ' opening.
      Dim result As MemoryStream
      Dim xslt As New XslCompiledTransform()
      Dim stream As New MemoryStream()
      ' The path is <AXsltTemplateRoot>\reports\<templateName>.xslt; for example, "MassList"
      ' becomes reports\MassList.xslt.
      Dim templatePath As String = Path.Combine(Settings.Instance.AXsltTemplateRoot, Path.Combine("reports", templateName & ".xslt"))
      If Not File.Exists(templatePath) Then
        Alert.Warning(Nothing, "Не удалось найти шаблон отчета: " & templatePath)
        result = Nothing
      Else
        xslt.Load(templatePath)
        ' No argument list is passed, so the template sees only the document's content.
        xslt.Transform(xmlDoc, Nothing, stream)
        result = stream
      End If
      Return result
    End Function

    ''' <summary>
    ''' Открыть отчет в Word
    ''' </summary>
    Private Shared Sub OpenWordDocument(ByVal xmlDoc As XmlDocument, ByVal templateName As String, Optional ByVal fileName As String = "", Optional ByVal documentName As String = "")
      ' The display name is documentName when given, otherwise the template name.
      Dim stream As MemoryStream = TransformXml(xmlDoc, templateName, fileName)
      If stream IsNot Nothing Then
        Dim name As String = If(documentName = String.Empty, templateName, documentName)
        ' GetBuffer hands over the stream's underlying array without copying it.
        GeneratorUtil.OpenWordDocument(Guid.Empty, Guid.Empty, name, stream.GetBuffer(), False, fileName, True, False, False, False, "")
      End If
    End Sub

    ''' <summary>
    ''' Открыть отчет в Excel
    ''' </summary>
    Private Shared Sub OpenExcelDocument(ByVal xmlDoc As XmlDocument, ByVal templateName As String, Optional ByVal fileName As String = "")
      ' Output goes to GeneratorUtil.OpenExcelDocument under a name built from "Список_процедур_",
      ' the date as dd_MM_yyyy and the time as HH_mm_ss, for every template sent here.
      Dim stream As MemoryStream = TransformXml(xmlDoc, templateName, fileName)
      If stream IsNot Nothing Then
        GeneratorUtil.OpenExcelDocument(String.Format("Список_процедур_{0}_{1}", DateTime.Now.ToString("dd_MM_yyyy"), DateTime.Now.ToString("HH_mm_ss")), stream.GetBuffer(), False, fileName, False)
      End If
    End Sub

    ''' <summary>
    ''' Добавить дочерний узел со значением в секции CDATA
    ''' </summary>
    Private Shared Sub AppendChildNode(ByRef xmlDoc As XmlDocument, ByRef parentNode As XmlNode, ByVal nodeName As String, ByVal value As String)
      ' Every value is wrapped in a CDATA section, so markup characters need no escaping.
      Dim node As XmlNode = xmlDoc.CreateElement(nodeName)
      ' A CDATA section cannot contain "]]>", so a space splits it: "a]]>b" becomes "a]] >b". A
      ' Nothing value throws a NullReferenceException here, which is why callers check for null
      ' first.
      node.AppendChild(xmlDoc.CreateCDataSection(value.Replace("]]>", "]] >")))
      parentNode.AppendChild(node)
    End Sub

#End Region

    ''' <summary>
    ''' Orders debtor rows for PrintDeptorList by their name column.
    ''' </summary>
    Private Class DeptorNameComparer
      Implements IComparer(Of DeptorDS.DeptorRow)

      Public Function Compare(ByVal x As DeptorDS.DeptorRow, ByVal y As DeptorDS.DeptorRow) As Integer Implements IComparer(Of DeptorDS.DeptorRow).Compare
        ' String.Compare uses the current culture, and a Nothing name sorts before any text.
        Return String.Compare(x.name, y.name)
      End Function
    End Class

  End Class
End Namespace
