' Holds one invoice's label and money figures in public Decimal fields filled by the constructor,
' which stores each value exactly as passed without deriving Total, Subtotal or Tax.
Option Strict On

Namespace ManagerProcedureForms
Public Class Invoice
    Public Label As String
    Public Amount As Decimal
    Public Discount As Decimal
    Public Total As Decimal
    Public Subtotal As Decimal
    Public Tax As Decimal

    ''' <summary>
    ''' Arguments are positional with total before subtotal and tax, so callers must follow this
    ''' order to keep the figures in the right fields.
    ''' </summary>
    Public Sub New(labelValue As String, amountValue As Decimal, discountValue As Decimal, totalValue As Decimal, subtotalValue As Decimal, taxValue As Decimal)
        Me.Label = labelValue
        Me.Amount = amountValue
        Me.Discount = discountValue
        Me.Total = totalValue
        Me.Subtotal = subtotalValue
        Me.Tax = taxValue
    End Sub
End Class
End Namespace
