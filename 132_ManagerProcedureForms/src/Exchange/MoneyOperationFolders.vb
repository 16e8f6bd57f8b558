' Maps a money operation and an accounting type to folders on disk. GetOperationTypeFolder picks a
' named subfolder of the operation folder for outcome, income or transfer. GetDocumentFolder
' builds on that path to find, or optionally create, a document subfolder named by the document
' Guid. Readers pass an existing Id with createIfMissing False and get an empty string when
' nothing is stored, while writers pass a new Guid with True.
Namespace Exchange
Public Class MoneyOperationFolders
    Public Shared Function GetOperationTypeFolder(ByVal operationId As Guid, ByVal accountingType As OBVEVO.Data.DBCommon.AccountingTypeEnum) As String
        Dim folderPath As String
        ' The operation folder path comes from FileStorageBO; the type subfolder is only combined
        ' here, not created.
        Dim operationFolderPath As String = OBVEVO.Data.BO.FileStorageBO.CreateMoneyOperationFolder(operationId, Nothing)

        Select Case accountingType
            Case OBVEVO.Data.DBCommon.AccountingTypeEnum.Outcome
                folderPath = System.IO.Path.Combine(operationFolderPath, "Расходы")

            Case OBVEVO.Data.DBCommon.AccountingTypeEnum.Income
                folderPath = System.IO.Path.Combine(operationFolderPath, "Доходы")

            Case OBVEVO.Data.DBCommon.AccountingTypeEnum.Transfer
                folderPath = System.IO.Path.Combine(operationFolderPath, "Переносы")

            ' Any other accounting type yields an empty string instead of a path.
            Case Else
                folderPath = String.Empty
        End Select
        Return folderPath
    End Function
    Public Shared Function GetDocumentFolder(ByVal operationId As Guid, ByVal documentId As Guid, ByVal accountingType As OBVEVO.Data.DBCommon.AccountingTypeEnum, ByVal createIfMissing As Boolean) As String
        Dim documentFolderPath As String
        Dim typeFolderPath = MoneyOperationFolders.GetOperationTypeFolder(operationId, accountingType)
        Dim typeFolder As New System.IO.DirectoryInfo(typeFolderPath)

        ' The type folder is made first so GetDirectories below searches an existing directory.
        If Not System.IO.Directory.Exists(typeFolderPath) Then
            System.IO.Directory.CreateDirectory(typeFolderPath)
        End If

        'ищем папку документа с именем, равным его ID
        Dim documentFolder As System.IO.DirectoryInfo = Linq.Enumerable.FirstOrDefault(typeFolder.GetDirectories(documentId.ToString), Function(K) K.Name = documentId.ToString)

        ' Nothing found means no subfolder carries exactly the Guid text as its name.
        If documentFolder Is Nothing Then
            If createIfMissing Then
                'не нашли, создаём
                'в случае чтения работаем только с существующими, если надо создать - на вход documentId - новый Guid
                typeFolder.CreateSubdirectory(documentId.ToString)
                'теперь можно сохранять чеки в созданный каталог
                documentFolderPath = System.IO.Path.Combine(typeFolderPath, documentId.ToString)
            Else
                documentFolderPath = String.Empty
            End If
        Else
            documentFolderPath = documentFolder.FullName
        End If

        Return documentFolderPath
    End Function

End Class
End Namespace
