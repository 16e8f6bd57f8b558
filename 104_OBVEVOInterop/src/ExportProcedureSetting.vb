' Holds seven independent Boolean switches for an export, each a property over its own private
' field. The class has no logic of its own: nothing links or validates the switches, and each one
' reads False until a caller sets it.
Namespace OBVEVO.Interop
    Public Class ExportProcedureSetting

        Private _exportNotes As Boolean
        Public Property ExportNotes() As Boolean
            Get
                Return Me._exportNotes
            End Get
            Set(ByVal value As Boolean)
                Me._exportNotes = value
            End Set
        End Property
        Private _exportCurrentCreditorRegistry As Boolean
        ''' <summary>
        ''' ExportCurrentCreditorRegistry and ExportCreditorRegistry are separate flags with
        ''' separate fields, so setting one leaves the other unchanged.
        ''' </summary>
        Public Property ExportCurrentCreditorRegistry() As Boolean
            Get
                Return Me._exportCurrentCreditorRegistry
            End Get
            Set(ByVal value As Boolean)
                Me._exportCurrentCreditorRegistry = value
            End Set
        End Property
        Private _CreditorRegistry As Boolean
        ''' <summary>
        ''' The backing field is _CreditorRegistry, not a field named after the property.
        ''' </summary>
        Public Property ExportCreditorRegistry() As Boolean
            Get
                Return Me._CreditorRegistry
            End Get
            Set(ByVal value As Boolean)
                Me._CreditorRegistry = value
            End Set
        End Property
        Private _Finanaliz As Boolean
        Public Property ExportFinanaliz() As Boolean
            Get
                Return Me._Finanaliz
            End Get
            Set(ByVal value As Boolean)
                Me._Finanaliz = value
            End Set
        End Property
        Private _Massa As Boolean
        Public Property ExportMassa() As Boolean
            Get
                Return Me._Massa
            End Get
            Set(ByVal value As Boolean)
                Me._Massa = value
            End Set
        End Property
        Private _AccountTransaction As Boolean
        Public Property ExportAccountTransaction() As Boolean
            Get
                Return Me._AccountTransaction
            End Get
            Set(ByVal value As Boolean)
                Me._AccountTransaction = value
            End Set
        End Property
        Private _Mail As Boolean

        ''' <summary>
        ''' Callers must use the name ExporMail exactly as spelled; its value is stored in _Mail.
        ''' </summary>
        Public Property ExporMail() As Boolean
            Get
                Return Me._Mail
            End Get
            Set(ByVal value As Boolean)
                Me._Mail = value
            End Set
        End Property
    End Class
End Namespace
