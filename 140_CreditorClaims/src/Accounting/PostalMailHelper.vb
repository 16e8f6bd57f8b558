Imports OBVEVO.Data
Imports OBVEVO.Data.BO

Namespace Accounting

''' <summary>
''' Вспомогательные методы для почтовых отправлений
''' </summary>
Public Class PostalMailHelper

#Region " Перечисления "

   ''' <summary>
   ''' Признак возврата отправления
   ''' </summary>
   Public Enum ReturnOption As Short

      ''' <summary>
      ''' None means the return option was not set. GetReturnFlag maps it to Nothing.
      ''' </summary>
      None = 0

      NoReturn = 1

      [Return] = 2

   End Enum

   ''' <summary>
   ''' Задает вид отправлений
   ''' </summary>
   Public Enum MailCategory

      ''' <summary>
      ''' Письмо простое
      ''' </summary>
      SimpleLetter = 0

      ''' <summary>
      ''' Письмо заказное
      ''' </summary>
      OrderedLetter = 1

      ''' <summary>
      ''' Письмо 1 класса заказное
      ''' </summary>
      PremiumOrderedLetter = 2

      ''' <summary>
      ''' Бандероль простая
      ''' </summary>
      SimpleParcel = 3

      ''' <summary>
      ''' Бандероль заказная
      ''' </summary>
      OrderedParcel = 4

   End Enum

#End Region

   ''' <summary>
   ''' Возвращает название вида отправления
   ''' </summary>
   Public Shared Function GetMailTypeName(mailType As Short) As String
      ' The Short is widened to Integer before the enum cast. Values outside 0 to 4 give an empty
      ' name.
      Return GetMailTypeName(CType(CInt(mailType), MailCategory))
   End Function

   ''' <summary>
   ''' Возвращает название вида отправления
   ''' </summary>
   Public Shared Function GetMailTypeName(mailType As MailCategory) As String
      Dim result As String

      Select Case mailType
         Case MailCategory.SimpleLetter
            result = "Письмо простое"
         Case MailCategory.OrderedLetter
            result = "Письмо заказное"
         Case MailCategory.PremiumOrderedLetter
            result = "Письмо 1 класса заказное"
         Case MailCategory.SimpleParcel
            result = "Бандероль простая"
         Case MailCategory.OrderedParcel
            result = "Бандероль заказная"
         Case Else
            result = String.Empty
      End Select

      Return result
   End Function

   ''' <summary>
   ''' Возвращает признак отсутствия возврата
   ''' </summary>
   Public Shared Function GetReturnFlag(envelopeReturn As ReturnOption) As Boolean?
      ' True means the item is not returned (NoReturn) and False means it is. None or any
      ' undefined value gives Nothing, so callers must handle three states.
      Dim result As Boolean?

      Select Case envelopeReturn
         Case ReturnOption.NoReturn
            result = True
         Case ReturnOption.Return
            result = False
         Case Else
            result = Nothing
      End Select

      Return result
   End Function

   ''' <summary>
   ''' Проверяет, что по идентификатору найдена ровно одна проводка
   ''' </summary>
   Public Shared Function HasSingleTransaction(transactionId As Guid) As Boolean
      Dim result As Boolean

      ' An empty id is rejected without a data lookup.
      If transactionId = Guid.Empty Then
         result = False
      Else
         Dim accountData As AccountDS = AccountTransactionBO.GetById(transactionId, Nothing)

         ' Only exactly one transaction row counts. Both no rows and several rows return False.
         If accountData Is Nothing Then
            result = False
         ElseIf accountData.AccountTransaction.Count = 0 Then
            result = False
         ElseIf accountData.AccountTransaction.Count > 1 Then
            result = False
         Else
            result = True
         End If
      End If

      Return result
   End Function

   ''' <summary>
   ''' Открывает страницу отслеживания отправления
   ''' </summary>
   Public Shared Sub OpenTrackingPage(trackingNumber As String)
      If Not String.IsNullOrEmpty(trackingNumber) Then
         ' The setting is joined to the literal before formatting, so it must not contain braces:
         ' String.Format would read them as format items. An empty or Nothing number opens
         ' nothing.
         Process.Start(String.Format(OBVEVO.Common.Settings.Instance.RussianPostLink & "tracking#{0}", trackingNumber))
      End If
   End Sub

   ''' <summary>
   ''' Возвращает размеры конвертов
   ''' </summary>
   Public Shared Function GetEnvelopeSizes() As Dictionary(Of String, String)
      ' A new dictionary is built on each call. Keys are the size codes and values are the
      ' captions shown to the user.
      Return New Dictionary(Of String, String) From {
         {"C4", "C4 (229мм x 324мм)"},
         {"C5", "C5 (162мм x 229мм)"},
         {"C6", "C6 (114мм x 162мм)"},
         {"DL", "DL (110мм x 220мм)"},
         {"A6", "A6 (105мм x 148мм)"},
         {"A7", "А7 (74мм х 105мм)"}}
   End Function

End Class

End Namespace
