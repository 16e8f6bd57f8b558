' Property-object item for the import wizard: a MassaBase ItemList row put in the Others system
' group, with each IMassaObject property mapped to a column. Setters for sale and write-off data
' also raise the related flags. A positive sale price, a contract number or a sale date marks the
' item sold, and a write-off date or reason marks it written off. Group and SubGroup accept
' UIParameter values from the wizard and always read back as Nothing.
Imports OBVEVO.Data

Namespace OBVEVO.Interop

    Public Class MassaObject
        Inherits OBVEVO.Interop.MassaBase
        Implements GALRIRIX.Economic.Objects.IMassaObject


        Public Sub New(transaction As Data.ItemListDS.ItemListRow, manproc_id As Guid)
            MyBase.new(transaction, manproc_id)

            ' This is the default group; the Group setter can later replace it with an id chosen
            ' in the wizard.
            _transaction.group_id = OBVEVO.Data.DBCommon.GetGuid(DBCommon.SystemItemGroups.Others)
        End Sub

        Public Property InventoryNumber As String Implements Economic.Objects.IMassaObject.InventoryNumber
            Get
                Return _transaction.inventory_number
            End Get
            Set(value As String)
                _transaction.inventory_number = value
            End Set
        End Property

        Public Property IsAtBalance As Boolean Implements Economic.Objects.IMassaObject.IsAtBalance
            Get
                Return _transaction.at_balance
            End Get
            Set(value As Boolean)
                _transaction.at_balance = value
            End Set
        End Property

        Public Property IsAvailable As Boolean Implements Economic.Objects.IMassaObject.IsAvailable
            Get
                Return _transaction.is_available
            End Get
            Set(value As Boolean)
                _transaction.is_available = value
            End Set
        End Property

        Public Property IsExclude As Boolean Implements Economic.Objects.IMassaObject.IsExclude
            Get
                Return _transaction.item_exclude
            End Get
            Set(value As Boolean)
                _transaction.item_exclude = value
            End Set
        End Property

        ''' <summary>
        ''' The three price setters store values without checks; MassaBase starts each one at 0.
        ''' </summary>
        Public Property PriceBalance As Double Implements Economic.Objects.IMassaObject.PriceBalance
            Get
                Return _transaction.price_balance
            End Get
            Set(value As Double)
                _transaction.price_balance = value
            End Set
        End Property

        Public Property PriceEstimation As Double Implements Economic.Objects.IMassaObject.PriceEstimation
            Get
                Return _transaction.price_estimation
            End Get
            Set(value As Double)
                _transaction.price_estimation = value
            End Set
        End Property

        Public Property PricePermanent As Double Implements Economic.Objects.IMassaObject.PricePermanent
            Get
                Return _transaction.price_permanent
            End Get
            Set(value As Double)
                _transaction.price_permanent = value
            End Set
        End Property

        ''' <summary>
        ''' A Nothing quantity is ignored, and the row keeps whatever it already holds.
        ''' </summary>
        Public Property Quantity As Double? Implements Economic.Objects.IMassaObject.Quantity
            Get
                Return _transaction.quantity
            End Get
            Set(value As Double?)
                If value.HasValue Then
                    _transaction.quantity = value.Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Uses the same valuta column as MassaCash.QuantityUnit, storing the unit text as given.
        ''' </summary>
        Public Property QuantityUnit As String Implements Economic.Objects.IMassaObject.QuantityUnit
            Get
                Return _transaction.valuta
            End Get
            Set(value As String)
                _transaction.valuta = value
            End Set
        End Property

        ''' <summary>
        ''' The price is always stored, but only a positive price sets item_sold. A value of 0 or
        ''' less never clears a flag set earlier, for example by SoldDate.
        ''' </summary>
        Public Property PriceSold As Double Implements Economic.Objects.IMassaObject.PriceSold
            Get
                Return _transaction.price_sold
            End Get
            Set(value As Double)
                _transaction.price_sold = value

                If value > 0 Then
                    _transaction.item_sold = True
                End If
            End Set
        End Property

        Public Property SoldContractNumber As String Implements Economic.Objects.IMassaObject.SoldContractNumber
            Get
                Return _transaction.sold_contract_number
            End Get
            Set(value As String)
                ' Only a non-empty contract number is used; Nothing or an empty string leaves both
                ' the number and the sold flag as they were.
                If Not String.IsNullOrEmpty(value) AndAlso value.Length > 0 Then
                    _transaction.sold_contract_number = value
                    _transaction.item_sold = True
                End If
            End Set
        End Property

        Public Property SoldDate As Date? Implements Economic.Objects.IMassaObject.SoldDate
            Get
                Return _transaction.date_sold
            End Get
            Set(value As Date?)
                ' Nothing and Date.MinValue are both ignored; any later date is stored and marks
                ' the item sold.
                If value.HasValue AndAlso value.Value > Date.MinValue Then
                    _transaction.date_sold = value.Value
                    _transaction.item_sold = True
                End If
            End Set
        End Property

        Public Property WriteOffDate As Date? Implements Economic.Objects.IMassaObject.WriteOffDate
            Get
                Return _transaction.write_off_date
            End Get
            Set(value As Date?)
                ' Same guard as SoldDate, but the flag raised is is_write_off.
                If value.HasValue AndAlso value.Value > Date.MinValue Then
                    _transaction.write_off_date = value.Value
                    _transaction.is_write_off = True
                End If
            End Set
        End Property

        Public Property WriteOffReason As String Implements Economic.Objects.IMassaObject.WriteOffReason
            Get
                Return _transaction.write_off_reason
            End Get
            Set(value As String)
                ' A non-empty reason on its own is enough to mark the item written off, even
                ' without a write-off date.
                If Not String.IsNullOrEmpty(value) AndAlso value.Length > 0 Then
                    _transaction.write_off_reason = value
                    _transaction.is_write_off = True
                End If
            End Set
        End Property

        ''' <summary>
        ''' The value is accepted and dropped: no column is written, and the getter returns Nothing.
        ''' </summary>
        Public Property Claim As Object Implements Economic.Objects.IMassaObject.Claim
            Get
                Return Nothing
            End Get
            Set(value As Object)

            End Set
        End Property

        Public Property Group As Object Implements Economic.Objects.IMassaObject.Group
            Get
                Return Nothing
            End Get
            Set(value As Object)
                ' Only an object whose exact type is UIParameter is used; its Id overwrites the
                ' Others group set in the constructor. Any other value, including Nothing, keeps
                ' the current group.
                If Not value Is Nothing AndAlso value.GetType Is GetType(Economic.Import.UIParameter) Then
                    _transaction.group_id = CType(value, Economic.Import.UIParameter).Id
                End If
            End Set
        End Property

        Public Property SubGroup As Object Implements Economic.Objects.IMassaObject.SubGroup
            Get
                Return Nothing
            End Get
            Set(value As Object)
                If Not value Is Nothing AndAlso value.GetType Is GetType(Economic.Import.UIParameter) Then
                    ' The parameter's Obj is converted with CShort into tag, so it must hold a
                    ' value CShort accepts, such as 3 or "3". A value above 32767 or a non-numeric
                    ' string throws.
                    _transaction.tag = CShort(CType(value, Economic.Import.UIParameter).Obj)
                End If
            End Set
        End Property

        Public Property MadeYear As Integer? Implements Economic.Objects.IMassaObject.MadeYear
            Get
                Return _transaction.made_year
            End Get
            Set(value As Integer?)
                ' Nothing leaves made_year as it is. Otherwise made_year is reset to 0, and
                ' TryParse writes the parsed Short back through VB's copy-back of the property
                ' argument. A year that does not fit a Short, such as 40000, leaves 0.
                If value.HasValue Then
                    _transaction.made_year = 0
                    Short.TryParse(CStr(value.Value), _transaction.made_year)
                End If
            End Set
        End Property

    End Class
End Namespace
