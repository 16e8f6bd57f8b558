' Turns external items (materials, cash and bank money, VAT, fixed assets and work in progress)
' into rows of an ItemListDS for one procedure, with one BaseKmImportBO subclass per kind. Each
' constructor loads the rows already stored into m_ExistItemKm, creates an empty m_NewItemKm and
' starts numbering from LastItemNumber. The caller passes every source item to AddKmItem, which
' counts it and runs a private Check. Check writes a log line and raises CountError when it
' rejects the item; an accepted item becomes a new row and m_ItemNumber moves on. AddItems must
' come last, because it stores all collected rows in a single ItemListBO.Create call and logs the
' totals.
Imports OBVEVO.Data.BO
Imports OBVEVO.Data
Imports GALRIRIX.KmImport

Namespace OBVEVO.Interop.KmImport

#Region "Конкурсная масса"


    ''' <summary>
    ''' Материалы
    ''' </summary>
    Public Class MaterialImportBO
        Inherits BaseKmImportBO


        ''' <summary>
        ''' Материалы
        ''' </summary>
        Public Sub New(ByVal ManProcID As Guid, ByVal GroupID As Guid)
            ' The base constructor runs first, so _ManProcID and LastItemNumber can be used in the
            ' lines after it.
            MyBase.New(ManProcID)
            _GroupID = GroupID

            ' New rows are numbered on from the last stored number, so the first imported material
            ' gets LastItemNumber and each accepted one after it adds 1.
            m_ItemNumber = LastItemNumber
            ' Existing rows are loaded for the whole procedure, not only for _GroupID, so the
            ' duplicate check in Check looks across every group.
            m_ExistItemKm = ItemListBO.GetList(ManProcID)
            ' Accepted rows collect here and stay in memory until AddItems stores them.
            m_NewItemKm = New ItemListDS

        End Sub

        ''' <summary>
        ''' This is the target group for every material row this instance creates.
        ''' </summary>
        Private _GroupID As Guid
        Private _UpdateIntvArg As OBVEVO.Common.CS.Sys.ThreadProcEventArgs

        ''' <summary>
        ''' непройденые записи
        ''' </summary>
        Public Overrides Sub AddItems()

            ' Nothing is written to the database before this point. An empty batch skips Create,
            ' and only the log lines are written.
            If m_NewItemKm.ItemList.Count > 0 Then
                ItemListBO.Create(m_NewItemKm)
            End If
            ' CountImport counts every item passed in. CountError counts the rejected ones. The
            ' third line counts the rows actually collected.
            _logReport.WriteLogText("Итого обработанно: " & CountImport.ToString())
            _logReport.WriteLogText("Обработано с ошибками: " & CountError.ToString())
            _logReport.WriteLogText("количество добавленых " & m_NewItemKm.ItemList.Count.ToString())
        End Sub


        ''' <summary>
        ''' добавление 
        ''' </summary>
        Public Overrides Sub AddKmItem(KmItem As IKmItem)
            ' The IKmItem is converted to KmItemMaterial when the call is made, so an item of any
            ' other type raises InvalidCastException here.
            AddKmItemMaterial(KmItem)
        End Sub

        Public Sub AddKmItemMaterial(item As KmItemMaterial)

            ' The item is counted before validation, so rejected items are included in the
            ' "processed" total that AddItems logs.
            CountImport += 1

            ' Check has already logged the reason and counted the error, so a rejected item only
            ' needs to leave here.
            If Check(item) = False Then
                Exit Sub
            End If

            '''''''''''''Добавление в базу!!! 
            Dim NewItem As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(m_NewItemKm)

            ' The row takes the current counter value. The counter moves only after the row is
            ' added, so rejected items leave no gaps in the numbering.
            NewItem.item_number = m_ItemNumber
            NewItem.manproc_id = _ManProcID
            NewItem.group_id = _GroupID
            NewItem.comment = item.Comment
            NewItem.name = item.Name
            ' Balance and permanent prices are passed as text and go through DBCommon.SetDbValue
            ' with the Currency type, not through direct assignment.
            DBCommon.SetDbValue(NewItem, "price_balance", item.PriceBalance.ToString(), DBCommon.DBTypeEnum.Currency)
            ' A quantity of zero is never written, so the column keeps whatever NewItemListRow
            ' gave it. A negative count never gets here because Check rejects it.
            If item.Count > 0 Then
                DBCommon.SetDbValue(NewItem, "quantity", item.Count, DBCommon.DBTypeEnum.Integer)
            End If
            DBCommon.SetDbValue(NewItem, "price_permanent", item.PricePermanent.ToString(), DBCommon.DBTypeEnum.Currency)
            NewItem.valuta = item.CountUnit
            NewItem.inventory_number = item.InventoryNumber

            ' The fields that the source does not supply get fixed defaults: zero sums, and no
            ' flags for sold, excluded, deposited, cancelled or written off.
            NewItem.price_estimation = 0
            NewItem.price_sold = 0
            NewItem.item_exclude = False
            NewItem.item_deposit = False
            NewItem.item_sold = False
            NewItem.item_sum = 0
            NewItem.at_balance = False
            NewItem.is_canceled = False
            NewItem.is_write_off = False
            NewItem.tag = 0
            ' Availability depends only on the permanent price. For example, 150 gives True, while
            ' 0 or a missing value gives False.
            If Not NewItem.Isprice_permanentNull Then
                NewItem.is_available = NewItem.price_permanent > 0
            Else
                NewItem.is_available = False
            End If

            m_NewItemKm.ItemList.AddItemListRow(NewItem)
            ' The counter moves only after the row has been added, so consecutive accepted items
            ' get consecutive numbers.
            m_ItemNumber += 1

        End Sub


        ''' <param name="item">Материалы</param>
        Private Function Check(ByVal item As IKmItemMaterial) As Boolean
            ' Every failed test sets result to False. The count and price tests run only while
            ' result is still True, so only the first of those reasons is added to the message.
            Dim result As Boolean = True

            Dim strError As New System.Text.StringBuilder
            strError.Append("Материал ")
            ' A missing name fails the item, but the duplicate test below still runs and can add
            ' its own text to the same message.
            If IsNothing(item.Name) OrElse item.Name.Length = 0 Then
                strError.AppendFormat("с номенклатурным номером {0} не имеет названия.", item.InventoryNumber)
                result = False
            Else
                strError.AppendFormat("'{0}' с номенклатурным номером {1} ", item.Name, item.InventoryNumber)
            End If
            ' An existing row counts as a duplicate when its comment contains "Код <inventory
            ' number>." anywhere, using the * wildcards of DataTable.Select LIKE. Rows accepted
            ' during the current run are not in m_ExistItemKm, so this test does not see them.
            If m_ExistItemKm.ItemList.Select(String.Format("comment LIKE '*Код {0}.*'", item.InventoryNumber)).Length > 0 Then
                strError.Append("уже существует.")
                result = False
            End If

            If result AndAlso item.Count < 0 Then
                strError.Append("не добавлен, т.к. количество меньше нуля.")
                result = False
            End If
            If result AndAlso item.PriceBalance < 0 Then
                strError.Append("не добавлен, т.к. стоимость меньше нуля.")
                result = False
            End If

            If result = False Then
                CountError += 1
            End If
            ' A log line is written for every item. For an accepted item the line only names the
            ' material and its number.
            _logReport.WriteLogText(strError.ToString())
            Return result
        End Function

    End Class

    ''' <summary>
    ''' Денежные средства
    ''' </summary>
    Public Class MoneyImportBO
        Inherits BaseKmImportBO


        ''' <summary>
        ''' Денежные средства
        ''' </summary>
        ''' <param name="UseDate">На дату</param>
        Public Sub New(ByVal ManProcID As Guid, ByVal UseDate As Date)
            MyBase.New(ManProcID)
            Me._UseDate = UseDate

            m_ItemNumber = LastItemNumber
            ' Only rows of the cash-assets system group are loaded, so the duplicate tests in
            ' Check compare against money rows only.
            m_ExistItemKm = ItemListBO.GetByGroup(ManProcID, DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets))
            m_NewItemKm = New ItemListDS

            ' The debtor is taken from the first ManagerProcedure row of the procedure. Its
            ' accounts and bank-type contacts are loaded once here and used for every item.
            Dim _deptorId As Guid = ManagerProcedureBO.GetByManProcId(ManProcID).ManagerProcedure(0).deptor_id
            _DeptorAccount = DeptorAccountBO.GetByDeptorId(_deptorId)
            ' The filter keeps only contacts whose type_id equals the Bank contact type, passed as
            ' the @p1 parameter.
            _ContactDS = ContactBO.GetByDeptorId(_deptorId, " C.type_id = @p1 ", DBCommon.GetGuid(DBCommon.ContactType.Bank))
        End Sub

        ''' <summary>
        ''' This date is compared with an account's close date in Check, to reject money on accounts
        ''' closed before it.
        ''' </summary>
        Private _UseDate As Date
        Private _DeptorAccount As DeptorAccountDS
        Private _ContactDS As ContactDS

        ''' <summary>
        ''' непройденые записи
        ''' </summary>
        Public Overrides Sub AddItems()

            If m_NewItemKm.ItemList.Count > 0 Then
                ItemListBO.Create(m_NewItemKm)
            End If
            _logReport.WriteLogText("Итого обработанно: " & CountImport.ToString())
            _logReport.WriteLogText("Обработано с ошибками: " & CountError.ToString())
            _logReport.WriteLogText("количество добавленых " & m_NewItemKm.ItemList.Count.ToString())
        End Sub


        ''' <summary>
        ''' добавление 
        ''' </summary>
        Public Overrides Sub AddKmItem(KmItem As IKmItem)
            AddKmItemMoney(KmItem)
        End Sub


        Public Sub AddKmItemMoney(item As IKmItem)
            ' DirectCast throws InvalidCastException if the item does not implement IKmItemMoney.
            Dim item_Money As IKmItemMoney = DirectCast(item, IKmItemMoney)
            CountImport += 1

            If Check(item_Money) Then
                ''''''''''''''''''''''''''''Добавление в базу!!! 
                Dim NewItem As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(m_NewItemKm)
                NewItem.item_number = m_ItemNumber
                NewItem.manproc_id = _ManProcID
                ' Money rows always go to the cash-assets system group, whatever group the caller
                ' uses elsewhere.
                NewItem.group_id = DBCommon.GetGuid(DBCommon.SystemItemGroups.CashAssets)
                NewItem.name = item.Name
                ' The money amount is kept in item_sum, while all the price fields below are set
                ' to zero.
                NewItem.item_sum = item.PriceBalance
                NewItem.comment = item.Comment
                ' type6 tells the two kinds apart (0 for cash, 1 for bank), and the duplicate
                ' tests in Check depend on it.
                Select Case item_Money.MoneyType
                    Case MoneyAccountType.Cash
                        NewItem.type6 = 0
                    Case MoneyAccountType.BANK
                        'у предприятия может быть несколько р/с в одном банке, нужно максимально уточнить
                        Dim drArray As ContactDS.ContactRow =
                            CType(_ContactDS.Contact.Select(String.Format("middlename='{0}' and firstname='{1}'",
                                item_Money.BankAccount.Bank.corr, item_Money.BankAccount.Bank.bik))(0),
                            ContactDS.ContactRow)
                        ' The bank contact matched here is the first one with the item's
                        ' correspondent account in middlename and its BIK in firstname. Check has
                        ' already made sure such a contact exists. The contact id is formatted
                        ' with braces ("B") for the filter.
                        If (_DeptorAccount.DeptorAccount.Select(
                            String.Format("account_contact_id='{0}'",
                                drArray.contact_id.ToString("B"))).Length > 1) Then
                            ' The bank name, stored in lastname, is added to the comment when more
                            ' than one debtor account points to this contact.
                            NewItem.comment &= String.Format(" У предприятия в банке '{0}' несколько р/с. ", drArray.lastname)
                        End If

                        NewItem.comment &= String.Format(" Расчетный счет '{0}', валюта '{1}'",
                            item_Money.BankAccount.Account, item_Money.Valuta)
                        ' The row keeps the contact id of the bank, so the account can be traced
                        ' to its bank contact.
                        NewItem.bank = DirectCast(drArray, ContactDS.ContactRow).contact_id
                        NewItem.type6 = 1
                End Select

                ' The valuta field is always set to "рубль". The item's own currency appears only
                ' in the comment text added above.
                NewItem.valuta = "рубль"
                NewItem.price_balance = 0
                NewItem.price_permanent = 0
                NewItem.price_estimation = 0
                NewItem.price_sold = 0
                NewItem.item_exclude = False
                NewItem.item_deposit = False
                NewItem.item_sold = False
                NewItem.at_balance = False
                NewItem.is_canceled = False
                NewItem.is_write_off = False
                NewItem.tag = 0

                m_NewItemKm.ItemList.AddItemListRow(NewItem)
                m_ItemNumber += 1
            End If

        End Sub


        ''' <summary>
        ''' проверка импорта денежных средств
        ''' </summary>
        Private Function Check(ByVal item_Money As IKmItemMoney) As Boolean
            ' Cash and bank items are validated on separate paths. The cash path logs and counts
            ' its own failures. The bank path builds one message and counts at the end.
            Dim result As Boolean
            Dim strError As New System.Text.StringBuilder
            Dim drDeptorAccount As DeptorAccountDS.DeptorAccountRow = Nothing
            Dim drArraycont As ContactDS.ContactRow
            Dim item_check As Boolean = True
            If item_Money.MoneyType = MoneyAccountType.Cash Then
                ' Cash is rejected if any stored money row has type6 = 0, meaning a cash record
                ' already exists for this procedure.
                If m_ExistItemKm.ItemList.Select("type6=0").Length > 0 Then
                    _logReport.WriteLogText("Запись о денежных средствах в кассе уже существует в конкурсной массе")
                    CountError += 1
                    result = False
                ElseIf item_Money.PriceBalance < 0 Then
                    _logReport.WriteLogText("Остаток в кассе меньше нуля.")
                    CountError += 1
                    result = False
                Else
                    result = True
                End If
            Else
                ' This text starts the log line. The tests below add the reason for a rejection,
                ' or nothing if the item is accepted.
                strError.AppendFormat("Денежные средства на р/с № {0} в банке '{1}' ", item_Money.BankAccount.Account,
                    item_Money.BankAccount.Bank.name)

                'проверка присутствия такого банка в предприятии
                If _ContactDS.Contact.Select(
                        String.Format("middlename='{0}' and firstname='{1}'", item_Money.BankAccount.Bank.corr,
                            item_Money.BankAccount.Bank.bik)).Length = 0 Then
                    strError.Append("не добавлены, т.к. у предприятия отсутствует р/с.")
                    item_check = False
                Else
                    drArraycont = CType(_ContactDS.Contact.Select(
                        String.Format("middlename='{0}' and firstname='{1}'",
                            item_Money.BankAccount.Bank.corr, item_Money.BankAccount.Bank.bik))(0),
                        ContactDS.ContactRow)

                    'проверка присутствия такого р/с у предприятия 
                    If _DeptorAccount.DeptorAccount.Select(
                        String.Format("account='{0}' and account_contact_id='{1}'",
                            item_Money.BankAccount.Account, drArraycont.contact_id)).Length = 0 Then
                        strError.Append("не добавлены, т.к. у предприятия отсутствует р/с.")
                        item_check = False
                    Else
                        drDeptorAccount =
                            CType(_DeptorAccount.DeptorAccount.Select(
                                String.Format("account='{0}' and account_contact_id='{1}'",
                                    item_Money.BankAccount.Account, drArraycont.contact_id))(0),
                            DeptorAccountDS.DeptorAccountRow)
                    End If


                End If

                'проверка закрытия р/с
                If item_check AndAlso drDeptorAccount.is_close AndAlso _UseDate.CompareTo(drDeptorAccount.close_date) > 0 Then
                    strError.AppendFormat("не добавлены, т.к. у предприятия  р/с закрыт с {0}.",
                        drDeptorAccount.close_date.ToShortDateString())
                    item_check = False
                End If

                'проверка наличия этого расчетного счета в конкурсной массе
                If item_check AndAlso m_ExistItemKm.ItemList.Select(
                    String.Format("name='{0}' and type6=1", item_Money.Name.Replace("'", "''"))).Length > 0 Then
                    ' The message is cleared first, so the log shows only "already included"
                    ' without the account and bank prefix.
                    strError.Remove(0, strError.Length)
                    strError.AppendFormat("уже включены в конкурсную массу.")
                    item_check = False
                End If


                'проверка остатка по счету
                If item_check AndAlso item_Money.PriceBalance < 0 Then
                    strError.AppendFormat("не добавлены, т.к. остаток меньше нуля.")
                    item_check = False
                End If

                ' For bank accounts each failure is counted here once. The cash branch above
                ' counts its own failures.
                If Not item_check Then
                    CountError += 1
                End If

                ' The bank path writes its message even when the item passes; in that case the
                ' message is only the account and bank description.
                _logReport.WriteLogText(strError.ToString())
                result = item_check
            End If
            Return result
        End Function


    End Class

    ''' <summary>
    ''' НДС
    ''' </summary>
    Public Class NDSImportBO
        Inherits BaseKmImportBO


        ''' <summary>
        ''' НДС
        ''' </summary>
        Public Sub New(ByVal ManProcID As Guid, ByVal groupID As Guid)
            MyBase.New(ManProcID)
            m_GroupID = groupID
            m_ItemNumber = LastItemNumber
            ' Existing rows are loaded only for the given group, so the VAT uniqueness test in
            ' Check applies per group.
            m_ExistItemKm = ItemListBO.GetByGroup(ManProcID, groupID)
            m_NewItemKm = New ItemListDS
        End Sub

        Private m_GroupID As Guid

        ''' <summary>
        ''' непройденые записи
        ''' </summary>
        Public Overrides Sub AddItems()

            If m_NewItemKm.ItemList.Count > 0 Then
                ItemListBO.Create(m_NewItemKm)
            End If

            ' These totals follow the same pattern as the other importers, with different wording.
            _logReport.WriteLogText("Обработано " & CountImport.ToString())
            _logReport.WriteLogText("из них с ошибками " & CountError.ToString())
            _logReport.WriteLogText("количество добавленых " & m_NewItemKm.ItemList.Count.ToString())
        End Sub


        ''' <summary>
        ''' добавление 
        ''' </summary>
        Public Overrides Sub AddKmItem(KmItem As IKmItem)
            AddKmItemNDS(KmItem)
        End Sub

        Public Sub AddKmItemNDS(item As IKmItem)
            ' The item is counted before Check runs, so rejected items are included in the
            ' processed total.
            CountImport += 1

            If Check(item) Then
                Dim NewItem As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(m_NewItemKm)
                NewItem.item_number = m_ItemNumber
                NewItem.manproc_id = _ManProcID
                NewItem.group_id = m_GroupID
                ' Every VAT row gets the fixed name "НДС". Check relies on this name to find an
                ' earlier VAT row.
                NewItem.name = "НДС"
                ' The VAT amount goes into item_sum, and all the price fields are set to zero.
                NewItem.item_sum = item.PriceBalance
                NewItem.comment = item.Comment

                NewItem.price_balance = 0
                NewItem.price_permanent = 0
                NewItem.price_estimation = 0
                NewItem.price_sold = 0
                NewItem.item_exclude = False
                NewItem.item_deposit = False
                NewItem.item_sold = False
                NewItem.at_balance = False
                NewItem.is_canceled = False
                NewItem.is_write_off = False
                NewItem.tag = 0

                m_NewItemKm.ItemList.AddItemListRow(NewItem)
                m_ItemNumber += 1
            End If
        End Sub

        ''' <summary>
        ''' проверяет возможность добавления записи
        ''' </summary>
        ''' <returns>результат проверки</returns>
        Function Check(ByVal item As IKmItem) As Boolean
            Dim strError As New System.Text.StringBuilder
            Dim result As Boolean = True
            ' A negative balance is tested first. If it fails, the uniqueness test is skipped.
            If item.PriceBalance < 0 Then
                strError.Append("Остаток меньше нуля.")
                result = False
            End If

            ' Only one VAT row per group is allowed. Any existing or already accepted row named
            ' НДС in the group blocks the new one.
            If result AndAlso (m_ExistItemKm.ItemList.Select("name='НДС'").Length > 0 OrElse
                m_NewItemKm.ItemList.Select("name='НДС'").Length > 0) Then
                ' The "т.к." text is added twice, so the message reads with the word repeated.
                strError.Append("не добавлена, т.к.")
                strError.Append("т.к. в конкурсной массе она уже существует.")
                result = False
            End If

            If result = False Then
                CountError += 1
            End If

            ' The log line is written even for an accepted item, in which case it is empty.
            _logReport.WriteLogText(strError.ToString())

            Return result
        End Function

    End Class

    ''' <summary>
    ''' Основные средства
    ''' </summary>
    Public Class OSImportBO
        Inherits BaseKmImportBO


        ''' <summary>
        ''' Основные средства
        ''' </summary>
        Public Sub New(ByVal ManProcID As Guid, ByVal GroupID As Guid, ByVal Group1C As IEnumItem)
            MyBase.New(ManProcID)
            ' Rows are loaded for the whole procedure, so an inventory number that already exists
            ' in any group blocks the item.
            m_ExistItemKm = ItemListBO.GetList(ManProcID)
            m_NewItemKm = New ItemListDS
            _GroupID = GroupID
            m_ItemNumber = LastItemNumber
            ' The optional 1C group filters the items that AddKmItem accepts. It can be changed
            ' later through the Group1C property.
            _Group1C = Group1C
        End Sub

        Private _Group1C As IEnumItem
        Private _GroupID As Guid

        Public Property Group1C() As IEnumItem
            Get
                Return _Group1C
            End Get
            Set(value As IEnumItem)
                _Group1C = value
            End Set
        End Property

        Public Overrides Sub AddKmItem(KmItem As IKmItem)
            ' With no 1C group set, every item is imported. Otherwise only items whose
            ' IdentifierGroupOS equals the group identifier go on. The others are skipped silently
            ' and are not counted in CountImport.
            If IsNothing(_Group1C) OrElse DirectCast(KmItem, IKmItemOS).IdentifierGroupOS = _Group1C.Identifier Then
                AddOSItem(DirectCast(KmItem, IKmItemOS))
            End If
        End Sub

        Public Sub AddOSItem(ByVal KmItemOS As IKmItemOS)

            ' Only items that passed the group filter reach this point, so CountImport counts just
            ' the items in the selected 1C group.
            CountImport += 1
            If Check(KmItemOS) Then
                ''''''''''''''''''''''''''Добавление в базу!!! 
                Dim NewItem As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(m_NewItemKm)
                NewItem.item_number = m_ItemNumber
                NewItem.manproc_id = _ManProcID
                NewItem.group_id = _GroupID

                NewItem.inventory_number = KmItemOS.InventoryNumber
                NewItem.name = KmItemOS.Name
                NewItem.price_balance = KmItemOS.PriceBalance
                ' The permanent price is the source's end cost, and the balance price is its
                ' original balance value.
                NewItem.price_permanent = KmItemOS.EndCost
                ' A DateCreate equal to the default Date value means no date was given, and
                ' made_year is left unset. Otherwise only the year is stored, as text.
                If KmItemOS.DateCreate <> Nothing Then
                    NewItem.made_year = KmItemOS.DateCreate.Year.ToString()
                End If
                NewItem.quantity = KmItemOS.Count
                NewItem.valuta = KmItemOS.CountUnit


                ' The object counts as available if either the actual count equals the count or
                ' the actual price equals the balance price. For example, count 3 with actual
                ' count 2 is still available when the prices match.
                NewItem.is_available = KmItemOS.ActualCount = KmItemOS.Count OrElse KmItemOS.ActualPrice = KmItemOS.PriceBalance
                ' The source comment gets the current import time appended, formatted by
                ' Common.Util.GetDate.
                NewItem.comment = $"{KmItemOS.Comment} Дата импорта объекта в базу {Common.Util.GetDate(Date.Now, Common.Util.DateFormat.DateTimeRus)}"
                NewItem.price_estimation = 0
                NewItem.price_sold = 0
                NewItem.item_exclude = False
                NewItem.item_deposit = False
                NewItem.item_sold = False
                NewItem.item_sum = 0
                ' Fixed assets are marked as on the balance sheet. The other importers in this
                ' region set this flag to False.
                NewItem.at_balance = True
                NewItem.is_canceled = False
                NewItem.is_write_off = False
                NewItem.tag = 0

                m_NewItemKm.ItemList.AddItemListRow(NewItem)
                m_ItemNumber += 1

            End If
        End Sub


        ''' <summary>
        ''' Наличие нескольких инвентарных номеров(у Объек)
        ''' </summary>
        Public Function Check(ByVal KmItemOS As IKmItemOS) As Boolean
            Dim result As Boolean = True

            Dim strError As New System.Text.StringBuilder
            strError.Append("Объект основных средств ")
            ' A missing name fails the item, but the inventory-number tests still run and add text
            ' to the same message.
            If IsNothing(KmItemOS.Name) OrElse KmItemOS.Name.Length = 0 Then
                strError.Append(" не имеет названия. ")
                result = False
            Else
                strError.AppendFormat("'{0}' ", KmItemOS.Name)
            End If

            If KmItemOS.InventoryNumber IsNot Nothing AndAlso KmItemOS.InventoryNumber.Length > 0 Then
                strError.AppendFormat("инв.№ {0}", KmItemOS.InventoryNumber)
            End If

            ' An existing row with the same inventory number, in any group of the procedure, marks
            ' the item as a duplicate. Rows accepted earlier in this run are not included.
            If m_ExistItemKm.ItemList.Select(String.Format("inventory_number = '{0}'", KmItemOS.InventoryNumber)).Length > 0 Then
                strError.Append("уже существует.")
                result = False
            End If

            ' The negative-price test runs only if the item has not already failed.
            If result AndAlso KmItemOS.PriceBalance < 0 Then
                strError.AppendFormat(", первоначальная стоимость меньше нуля.")
                result = False
            End If

            If result = False Then
                CountError += 1
            End If
            _logReport.WriteLogText(strError.ToString())
            Return result
        End Function


        ''' <summary>
        ''' непройденые записи
        ''' </summary>
        Public Overrides Sub AddItems()

            ' All accepted fixed assets are written here in a single Create call. Before this,
            ' they exist only in m_NewItemKm.
            If m_NewItemKm.ItemList.Count > 0 Then
                ItemListBO.Create(m_NewItemKm)
            End If
            _logReport.WriteLogText("Количество обработанных объектов основных средств " & CountImport.ToString())
            _logReport.WriteLogText("Количество ошибок при обработке: " & CountError.ToString())
            _logReport.WriteLogText("Количество добавленых объектов основных средств: " & m_NewItemKm.ItemList.Count.ToString())
        End Sub

    End Class

    ''' <summary>
    ''' Объекты незавершенного строительства
    ''' </summary>
    Public Class WorkInProcImportBO
        Inherits BaseKmImportBO


        ''' <summary>
        ''' Объекты незавершенного строительства
        ''' </summary>
        Public Sub New(ByVal ManProcID As Guid, ByVal GroupID As Guid)
            MyBase.New(ManProcID)
            m_GroupID = GroupID
            m_ItemNumber = LastItemNumber
            ' Rows are loaded for the whole procedure, so Check rejects a name that already exists
            ' in any group.
            m_ExistItemKm = ItemListBO.GetList(ManProcID)
            m_NewItemKm = New ItemListDS
        End Sub

        Private m_GroupID As Guid

        ''' <summary>
        ''' непройденые записи
        ''' </summary>
        Public Overrides Sub AddItems()

            If m_NewItemKm.ItemList.Count > 0 Then
                ItemListBO.Create(m_NewItemKm)
            End If
            _logReport.WriteLogText("Обработано " & CountImport.ToString())
            _logReport.WriteLogText("из них с ошибками " & CountError.ToString())
            _logReport.WriteLogText("количество добавленых " & m_NewItemKm.ItemList.Count.ToString())

        End Sub


        ''' <summary>
        ''' добавление 
        ''' </summary>
        Public Overrides Sub AddKmItem(KmItem As IKmItem)
            AddKmItemWorkInProc(KmItem)
        End Sub

        Public Sub AddKmItemWorkInProc(item As IKmItem)
            ' Every item is counted, including the ones that Check rejects.
            CountImport += 1

            If Check(item) = False Then
                Exit Sub
            End If

            ''''''''''''''''''''''''''Добавление в базу!!! 
            Dim NewItem As ItemListDS.ItemListRow = ItemListBO.NewItemListRow(m_NewItemKm)
            NewItem.item_number = m_ItemNumber
            NewItem.manproc_id = _ManProcID
            NewItem.group_id = m_GroupID

            NewItem.name = item.Name
            NewItem.price_balance = item.PriceBalance
            NewItem.inventory_number = item.InventoryNumber
            NewItem.comment = item.Comment

            ' Each work-in-progress object is stored as a single piece with unit "шт.", whatever
            ' the source contains.
            NewItem.quantity = 1
            NewItem.valuta = "шт."
            NewItem.item_sum = 0
            ' Only the balance price comes from the source. The other sums are set to zero.
            NewItem.price_permanent = 0
            NewItem.price_estimation = 0
            NewItem.price_sold = 0
            NewItem.item_exclude = False
            NewItem.item_deposit = False
            NewItem.item_sold = False
            NewItem.at_balance = False
            NewItem.is_canceled = False
            NewItem.is_write_off = False
            NewItem.tag = 0

            m_NewItemKm.ItemList.AddItemListRow(NewItem)
            m_ItemNumber += 1

        End Sub

        Private Function Check(ByVal item As IKmItem) As Boolean
            Dim strError As New System.Text.StringBuilder
            Dim result As Boolean = True
            strError.Append("Объект внеоборотных активов ")
            If IsNothing(item.Name) OrElse item.Name.Length = 0 Then
                strError.AppendFormat("№ {0} не имеет названия.", item.InventoryNumber)
                result = False
            Else
                strError.AppendFormat("'{0}' № {1} ", item.Name, item.InventoryNumber)
                ' The duplicate test runs only when a name is present. It compares names exactly,
                ' with single quotes doubled for DataTable.Select.
                If m_ExistItemKm.ItemList.Select(String.Format("name = '{0}'", item.Name.Replace("'", "''"))).Length > 0 Then
                    strError.Append(" уже существует.")
                    result = False
                End If
            End If

            ' A negative price is checked only after the name and duplicate tests have passed.
            If result AndAlso item.PriceBalance < 0 Then
                strError.AppendFormat(", стоимость меньше нуля.")
                result = False
            End If

            If result = False Then
                CountError += 1
            End If
            ' An empty log line is written before each item's message to separate the entries.
            _logReport.WriteLogText("")
            _logReport.WriteLogText(strError.ToString())
            Return result
        End Function

    End Class

#End Region

End Namespace
