Partial Public Class DeptorDS

    Partial Public Class DeptorRow

        ''' <summary>The procedure of the debtor that the mass living-wage repayment's query adds to the row (column _manproc_id).</summary>
        Public ReadOnly Property _manproc_id() As System.Guid
            Get
                Return CType(Me("_manproc_id"), System.Guid)
            End Get
        End Property

    End Class

End Class
