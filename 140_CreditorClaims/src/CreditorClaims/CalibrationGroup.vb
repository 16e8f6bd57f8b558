' Holds one named calibration group as six public, writable fields that the constructor fills.
Namespace CreditorClaims
Public Class CalibrationGroup
Public Title As String
Public Amount As Decimal
Public Coefficient As Decimal
Public Minimum As Decimal
Public Maximum As Decimal
Public Scale As Decimal

''' <summary>
''' Arguments map to the fields in order, with no checks, so Minimum may exceed Maximum.
''' </summary>
Sub New(cal_group_title As String, cal_group_amount As Decimal, cal_group_coefficient As Decimal, cal_group_minimum As Decimal, cal_group_maximum As Decimal, cal_group_scale As Decimal)
Title = cal_group_title
Amount = cal_group_amount
Me.Coefficient = cal_group_coefficient
Me.Minimum = cal_group_minimum
Me.Maximum = cal_group_maximum
Me.Scale = cal_group_scale
End Sub
End Class
End Namespace
