' Builds paths to the income, expense and transfer subfolders under a money-operation folder
' obtained from FileStorageBO, and locates a per-document subfolder inside them.
' GetOrCreateDocumentFolder relies on GetAccountingFolder for the base path, makes sure that
' folder exists, and then finds, or optionally creates, a folder named exactly after the document
' Guid.
Imports OBVEVO.Data

Namespace Accounting
Public Class FolderPaths
    ''' <summary>
    ''' Возвращает путь к подпапке с расписками о доходах/расходах/переносах
    ''' </summary>
    Public Shared Function GetAccountingFolder(ByVal ID As Guid, ByVal accountingType As DBCommon.AccountingTypeEnum) As String
        Dim moneyOperationFolder = BO.FileStorageBO.CreateMoneyOperationFolder(ID, Nothing)

        ' Only Outcome, Income and Transfer map to a subfolder; any other type yields an empty
        ' string, which callers must check.
        Select Case accountingType
            Case DBCommon.AccountingTypeEnum.Outcome
                Return System.IO.Path.Combine(moneyOperationFolder, "Расходы")
            Case DBCommon.AccountingTypeEnum.Income
                Return System.IO.Path.Combine(moneyOperationFolder, "Доходы")
            Case DBCommon.AccountingTypeEnum.Transfer
                Return System.IO.Path.Combine(moneyOperationFolder, "Переносы")
            Case Else
                Return String.Empty
        End Select
    End Function

    Public Shared Function GetOrCreateDocumentFolder(ByVal ID As Guid, ByVal documentId As Guid, ByVal accountingType As DBCommon.AccountingTypeEnum, ByVal createIfMissing As Boolean) As String
        Dim docFolder = GetAccountingFolder(ID, accountingType)
        ' An unknown accounting type gives an empty path here, and the DirectoryInfo constructor
        ' throws on an empty string.
        Dim dtFolder As New System.IO.DirectoryInfo(docFolder)

        ' The type folder is created first so that the GetDirectories lookup below always has a
        ' directory to search.
        If Not System.IO.Directory.Exists(docFolder) Then
            System.IO.Directory.CreateDirectory(docFolder)
        End If

        '- Поиск папки по Код-у документа (документ может быть переименован на предыдущих этапах, но Код не изменится)
        Dim subFolders = dtFolder.GetDirectories(documentId.ToString())

        ' GetDirectories treats the Guid text as a search pattern, so the exact name comparison
        ' keeps only a folder named exactly after the Guid.
        Dim _directory = subFolders.FirstOrDefault(Function(f) f.Name = documentId.ToString())

        ' When createIfMissing is False, a missing folder returns an empty string and nothing is
        ' created.
        If _directory Is Nothing Then
            If createIfMissing Then
                dtFolder.CreateSubdirectory(documentId.ToString())
                Return System.IO.Path.Combine(docFolder, documentId.ToString())
            Else
                Return String.Empty
            End If
        End If

        Return _directory.FullName
    End Function

End Class
End Namespace
