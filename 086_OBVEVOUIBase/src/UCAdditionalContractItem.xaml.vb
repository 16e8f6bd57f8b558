' Shows one additional contract as a numbered line of text and turns the user's edit and delete
' gestures into index-carrying events. Init must run first: it stamps the item's list number onto
' the contract and builds the display string. Both events are Shared, so a handler attached once
' receives them from every instance of this control, and the index is the only way to tell which
' item was meant.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports GARTARO.Domain.Interfaces
Imports OBVEVO.Domain.Interfaces
Imports OBVEVO.Domain.Procedures
Imports OBVEVO.UIBase.Resources
Imports OBVEVO.Domain
Imports System.Windows.Markup

Partial Public Class UCAdditionalContractItem
    Inherits UserControl
    Implements IComponentConnector
    ''' <summary>
    ''' Raised with the index taken from the Tag of the clicked button or double-clicked grid.
    ''' </summary>
    Public Shared Event EditAdditionalContractEvent(ByVal index As Integer)
    Public Shared Event DeleteAdditionalContractEvent(ByVal index As Integer)

    Public Property AdditionaContractItem As AdditionalContractInfo

    Public Property AdditionalContractInfo As String

    Public Property NumberAdditionalContract As Integer


    ''' <summary>
    ''' For number 3 and contract number "12" with no date, the text becomes "3.  № 12", with two
    ''' spaces because ". " is followed by " № ". NumberInList is written back so list owners can
    ''' find the contract by this index.
    ''' </summary>
    Public Sub Init(ByVal additionaContract As AdditionalContractInfo, ByVal number As Integer)
        AdditionaContractItem = additionaContract
        AdditionaContractItem.NumberInList = number
        AdditionalContractInfo = String.Empty
        NumberAdditionalContract = number

        AdditionalContractInfo += number.ToString() + ". "
        If Not String.IsNullOrEmpty(AdditionaContractItem.NumberContract) Then
            AdditionalContractInfo += " № " + AdditionaContractItem.NumberContract
        End If
        If Not String.IsNullOrEmpty(AdditionaContractItem.DateContract) Then
            AdditionalContractInfo += " от " + AdditionaContractItem.DateContract
        End If
    End Sub

    Private Sub BtnEditAdditionalContract_Click(sender As Object, e As RoutedEventArgs)
        Dim btnEdit As Button = CType(sender, Button)
        ' The Tag is an Object and is converted to Integer implicitly, so it must hold a value
        ' convertible to a number.
        RaiseEvent EditAdditionalContractEvent(btnEdit.Tag)
    End Sub

    Private Sub BtnDeleteAdditionalContractClick(sender As Object, e As RoutedEventArgs)
        Dim btnDelete As Button = CType(sender, Button)
        RaiseEvent DeleteAdditionalContractEvent(btnDelete.Tag)
    End Sub

    Private Sub UCAdditionalContractItem_Loaded(sender As Object, e As RoutedEventArgs)
        ' The handler is attached to the window-level presentation source of this control, not to
        ' the control itself.
        AddHandler PresentationSource.FromVisual(sender).ContentRendered, AddressOf OnContentRendered
    End Sub

    Private Sub OnContentRendered(sender As Object, e As EventArgs)
        ' The handler detaches itself on the first render, so it runs only once per Loaded.
        RemoveHandler DirectCast(sender, PresentationSource).ContentRendered, AddressOf OnContentRendered
    End Sub

    Private Sub AdditionalContractText_MouseDown(sender As Object, e As MouseButtonEventArgs)
        ' Only a left-button double click counts; single clicks and other buttons are ignored.
        If e.LeftButton = MouseButtonState.Pressed AndAlso e.ClickCount = 2 Then
            Dim grid As Grid = CType(sender, Grid)
            RaiseEvent EditAdditionalContractEvent(grid.Tag)
        End If
    End Sub

End Class
