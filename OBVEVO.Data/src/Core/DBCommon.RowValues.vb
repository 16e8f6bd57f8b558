Partial Module DBCommon

    ''' <summary>
    ''' SetDbValue as the forms call it, without the kind: the value is read as the column's type
    ''' (text for a text column, a date for a date column …).
    ''' </summary>
    Public Sub SetDbValue(ByVal row As DataRow, ByVal column As String, ByVal value As Object)
        If row Is Nothing OrElse String.IsNullOrEmpty(column) Then Return
        Dim kind As DBTypeEnum = DBTypeEnum.String
        Select Case System.Type.GetTypeCode(row.Table.Columns(column).DataType)
            Case TypeCode.Int32 : kind = DBTypeEnum.Integer
            Case TypeCode.Int64 : kind = DBTypeEnum.Long
            Case TypeCode.Int16, TypeCode.Byte : kind = DBTypeEnum.SmallInt
            Case TypeCode.Double, TypeCode.Single : kind = DBTypeEnum.Double
            Case TypeCode.Decimal : kind = DBTypeEnum.Decimal
            Case TypeCode.DateTime : kind = DBTypeEnum.DateTime
            Case TypeCode.Boolean : kind = DBTypeEnum.Boolean
            Case Else
                If row.Table.Columns(column).DataType Is GetType(Guid) Then kind = DBTypeEnum.Guid
        End Select
        SetDbValue(row, column, value, kind)
    End Sub

End Module
