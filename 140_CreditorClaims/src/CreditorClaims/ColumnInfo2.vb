Namespace CreditorClaims
''' <summary>
''' Конфигурация колонки в таблице выбора статей расхода для реализации.
''' </summary>
Public Class ColumnInfo2

    ''' <summary>
    ''' Возвращает или задает идентификатор колонки.
    ''' </summary>
    Public Name As String

    ''' <summary>
    ''' Возвращает или задает наименование колонки.
    ''' </summary>
    Public Caption As String

    ''' <summary>
    ''' Возвращает или задает тип информации в колонке.
    ''' </summary>
    Public ColumnType As System.Type

    ''' <summary>
    ''' Возвращает или задает ширину колонки.
    ''' </summary>
    Public Width As Integer

    ''' <summary>
    ''' Создает новый экземпляр  класса <see cref="ColumnInfo2"/> с заданными значениями.
    ''' </summary>
    Public Sub New(ByVal Id As String, ByVal Title As String, ByVal type As System.Type,
                   ByVal ColumnWidth As Integer)

        ' Name must match a column in the source rows and be unique in the selection table.
        ' "is_select" is already used by the checkbox column.
        Me.Name = Id
        Me.Caption = Title
        ' GetType(Boolean) makes the grid show a checkbox column, and any other type gives a plain
        ' column.
        Me.ColumnType = type
        Me.Width = ColumnWidth

    End Sub

End Class
End Namespace
