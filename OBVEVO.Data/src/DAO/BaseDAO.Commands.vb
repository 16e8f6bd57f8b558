Imports System.Data

Namespace DAO

    ''' <summary>
    ''' The commands 032's register data-access classes (MassiveRegisterDAO, RegisterKommersantDAO) build on the
    ''' connection: insert, update and delete are the adapter's own (the BO runs oleDBDA.InsertCommand), the
    ''' two selects stand beside them; _conn is the connection the class was made for.
    ''' </summary>
    Partial Public Class BaseDAO

        Protected _conn As IDbConnection

        Public Property InsertCommand As IDbCommand
            Get
                Return oleDBDA.InsertCommand
            End Get
            Set(value As IDbCommand)
                oleDBDA.InsertCommand = value
            End Set
        End Property

        Public Property UpdateCommand As IDbCommand
            Get
                Return oleDBDA.UpdateCommand
            End Get
            Set(value As IDbCommand)
                oleDBDA.UpdateCommand = value
            End Set
        End Property

        Public Property DeleteCommand As IDbCommand
            Get
                Return oleDBDA.DeleteCommand
            End Get
            Set(value As IDbCommand)
                oleDBDA.DeleteCommand = value
            End Set
        End Property

        Public Property SelectAllCommand As IDbCommand

        Public Property SelectDefault As IDbCommand

    End Class

End Namespace
