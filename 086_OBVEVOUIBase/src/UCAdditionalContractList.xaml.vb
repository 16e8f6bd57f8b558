' Fills a list box with one UCAdditionalContractItem per contract in a BindingSource and relays
' their edit and delete requests as the matching contract objects. Init subscribes to the item
' control's Shared events, copies the contracts into _itemList and numbers the item controls from
' 1. When an item raises an index, the contract whose NumberInList equals that index is looked up
' and passed on. UpdateAdditionalContractList repeats the build on the existing lists, so Init
' must have run before it.
Imports System.Windows

Partial Public Class UCAdditionalContractList
    Public Event EditAdditionalContractEvent(ByVal additionalContractItem As Domain.Procedures.AdditionalContractInfo)
    Public Event DeleteAdditionalContractEvent(ByVal additionalContractItem As Domain.Procedures.AdditionalContractInfo)

    ''' <summary>
    ''' Holds the item controls that are shown in the list box.
    ''' </summary>
    Private Property _additionalContractItemList As List(Of UCAdditionalContractItem)

    ''' <summary>
    ''' Holds the contracts in source order, each one numbered by its item control's Init, and
    ''' serves as the lookup table for index events.
    ''' </summary>
    Private _itemList As List(Of Domain.Procedures.AdditionalContractInfo)

    Public Sub Init(ByVal additionalContractList As Windows.Forms.BindingSource)

        ' The events are Shared, so each call adds one more subscription. RemoveAllHandlers undoes
        ' one of them.
        AddAllHandlers()

        _itemList = New List(Of Domain.Procedures.AdditionalContractInfo)
        If additionalContractList.Count > 0 Then
            _itemList.AddRange(additionalContractList.List)
        End If

        _additionalContractItemList = New List(Of UCAdditionalContractItem)()
        ' Numbering starts at 1, which matches the NumberInList values that index events later
        ' carry.
        Dim currentIndex = 1
        For Each itemObject As Object In additionalContractList
            Dim localObject = itemObject
            Dim item As Domain.Procedures.AdditionalContractInfo = CType(localObject, Domain.Procedures.AdditionalContractInfo)
            Dim additionalContractControl As New UCAdditionalContractItem()
            additionalContractControl.Init(item, currentIndex)
            currentIndex += 1
            _additionalContractItemList.Add(additionalContractControl)
        Next

        LbAdditionalContractList.ItemsSource = _additionalContractItemList

        If _itemList.Count > 0 Then
            LblAdditionalContractHeader.Visibility = Visibility.Visible
        Else
            LblAdditionalContractHeader.Visibility = Visibility.Hidden
        End If

    End Sub

    Private Sub ItemEditAdditionalContract(ByVal index As Integer)
        ' First() throws if no contract carries this index, for example after the list was rebuilt
        ' without it.
        Dim item = (From itm In _itemList Where itm.NumberInList = index).First()
        RaiseEvent EditAdditionalContractEvent(item)
    End Sub

    Private Sub ItemDeleteAdditionalContract(ByVal index As Integer)
        Dim item = (From itm In _itemList Where itm.NumberInList = index).First()
        RaiseEvent DeleteAdditionalContractEvent(item)
    End Sub

    Public Sub UpdateAdditionalContractList(ByVal additionalContractList As Windows.Forms.BindingSource)


        _additionalContractItemList.Clear()
        _itemList.Clear()
        If additionalContractList.Count > 0 Then
            _itemList.AddRange(additionalContractList.List)
        End If

        Dim currentIndex = 1
        For Each itemObject As Object In additionalContractList
            Dim localObject = itemObject
            Dim item As Domain.Procedures.AdditionalContractInfo = CType(localObject, Domain.Procedures.AdditionalContractInfo)
            Dim additionalContractControl As New UCAdditionalContractItem()
            additionalContractControl.Init(item, currentIndex)
            currentIndex += 1
            _additionalContractItemList.Add(additionalContractControl)
            additionalContractControl.UpdateLayout()
        Next

        ' A new list instance is assigned because setting ItemsSource to the same reference would
        ' not make the list box reload its items.
        Dim list As New List(Of UCAdditionalContractItem)()
        list.AddRange(_additionalContractItemList)

        LbAdditionalContractList.ItemsSource = list

        If _itemList.Count > 0 Then
            LblAdditionalContractHeader.Visibility = Visibility.Visible
        Else
            LblAdditionalContractHeader.Visibility = Visibility.Hidden
        End If


    End Sub

    Public Sub AddAllHandlers()

        AddHandler UCAdditionalContractItem.EditAdditionalContractEvent, AddressOf ItemEditAdditionalContract
        AddHandler UCAdditionalContractItem.DeleteAdditionalContractEvent, AddressOf ItemDeleteAdditionalContract

    End Sub

    Public Sub RemoveAllHandlers()

        RemoveHandler UCAdditionalContractItem.EditAdditionalContractEvent, AddressOf ItemEditAdditionalContract
        RemoveHandler UCAdditionalContractItem.DeleteAdditionalContractEvent, AddressOf ItemDeleteAdditionalContract

    End Sub
End Class
