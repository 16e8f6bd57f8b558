' Describes one expected creditor table and collects what is found for it. The constructor sets
' the identifying keyword, description, Hand header definitions, creditor flag, queue number and
' part. Rows, the start row and column, HandsIndex and IsFilled are filled in later, as the table
' is located and read.
Namespace OBVEVO.Interop
    Public Class ImportCreditorTable

        Public Creditor As Boolean = False
        Public KeyWord As String = String.Empty
        Public Description As String = String.Empty
        Public Hand As System.Array = Nothing
        Public Rows As New ArrayList
        'Фактическая строка начала табличной части 
        Public StartRowIndex As Integer = -1
        'Фактический столбец начала табличной части 
        Public StartColumnIndex As Integer = -1
        ''' <summary>
        ''' Holds one column position per Hand entry, read by CreditorRecord.FillFromRows. A
        ''' negative entry means that header's column is absent.
        ''' </summary>
        Public HandsIndex As New ArrayList
        'Данные строки таблицы заполнены  
        Public IsFilled As Boolean = False
        ''' <summary>
        ''' Stays true until at least one row has been added to Rows.
        ''' </summary>
        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return (Rows.Count = 0)
            End Get
        End Property
        Public Sub New(ByVal keyWord As String, ByVal description As String, ByVal hand As System.Array, ByVal creditor As Boolean, ByVal queueNo As Integer, ByVal part As Integer)
            Me.KeyWord = keyWord
            Me.Description = description
            Me.Hand = hand
            Me.Creditor = creditor
            Me.QueueNo = queueNo
            Me.Part = part
        End Sub
        Public QueueNo As Integer
        Public Part As Integer
    End Class
End Namespace
