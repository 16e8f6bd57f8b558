Namespace KmImport.FromExcel.Inventory

   ''' <summary>
   ''' Строка документа не заполнила обязательное поле; строка пропускается.
   ''' </summary>
   Public Class EmptyRequiredFieldException
      Inherits Exception

      Private ReadOnly m_NameRequiredField As String

      ''' <param name="nameRequiredField">Название колонки обязательного поля</param>
      Public Sub New(nameRequiredField As String)
         MyBase.New(String.Format("Не заполнено обязательное поле '{0}'.", nameRequiredField))
         m_NameRequiredField = nameRequiredField
      End Sub

      ''' <summary>
      ''' Название колонки обязательного поля
      ''' </summary>
      Public ReadOnly Property NameRequiredField() As String
         Get
            Return m_NameRequiredField
         End Get
      End Property

   End Class

End Namespace
