Imports GALRIRIX.KmImport
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Data.DBCommon
Namespace OBVEVO.Interop.KmImport
''' <summary>
''' Base for importers of records from the inventory source. Subclasses queue accepted records in
''' m_NewItemKm through AddKmItem and write them out and log the totals in AddItems.
''' </summary>
Public MustInherit Class BaseKmImportBO

    ''' <summary>Идентификатор процедуры.</summary>
    Protected ReadOnly _ManProcID As Guid

    ''' <summary>Датасет с записями которые уже есть.</summary>
    Protected m_ExistItemKm As Object

    ''' <summary>Датасет с записями которые будут добавлены.</summary>
    Protected m_NewItemKm As Object

    ''' <summary>Объект для запись итогов импорта</summary>
    Protected _logReport As WriteLog


    ' счетчик последнего номера, должен быть переменной уровня класса
    Protected m_ItemNumber As Integer

    ''' <summary>Счетчик обработанных объектов.</summary>
    Protected m_countImport As Integer

    ''' <summary>Счетчик ошибок при обработке.</summary>
    Protected m_countError As Integer

    Public Sub New(ByVal ManProcID As Guid)
        _ManProcID = ManProcID
    End Sub

    Public Property CountImport() As Integer
        Get
            Return m_countImport
        End Get
        Set(ByVal Value As Integer)
            m_countImport = Value
        End Set
    End Property


    Public Property CountError() As Integer
        Get
            Return m_countError
        End Get
        Set(ByVal Value As Integer)
            m_countError = Value
        End Set
    End Property

    ''' <summary>
    ''' Получение следующего номера
    ''' </summary>
    Protected Overridable ReadOnly Property LastItemNumber() As Integer
        Get
            ' Numbering starts at 1 when the procedure has no items. Otherwise it continues from
            ' the stored maximum, e.g. last item_number 41 gives 42.
            Dim last As Integer = 1
            Dim ds As ItemListDS = BO.ItemListBO.GetLastItemNumber(_ManProcID, Nothing)
            If ds.ItemList.Count <> 0 Then
                Dim row As ItemListDS.ItemListRow = ds.ItemList(0)
                ' A null item_number reads as 0, so the result is still 1.
                last = last + IntDBValue(row, "item_number", 0)
                ds.Clear()
            End If
            ds.Dispose()
            Return last
        End Get
    End Property

    ''' <summary>Обновление тех. информации по итогам обработки.</summary>
    Public MustOverride Sub AddItems()

    ''' <summary>Добавление в список записей по дебиторке.</summary>
    Public MustOverride Sub AddKmItem(ByVal KmItem As IKmItem)

    ' объект записи итогов обработки
    Public WriteOnly Property logReport() As WriteLog
        Set(value As WriteLog)
            ' Must be set before items are added, because the derived importer writes to it
            ' without a null check.
            Me._logReport = value
        End Set
    End Property

End Class
End Namespace
