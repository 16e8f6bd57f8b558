Imports System.IO
Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon

Namespace App.Interop
''' <summary>
''' Папки корреспонденции
''' </summary>
Public Class CorrespondenceFolders

   ''' <summary>
   ''' Возвращает путь к папке корреспонденции заданного типа
   ''' </summary>
   ''' <param name="procedureId"></param>
   ''' <param name="mailType"></param>
   Public Shared Function GetMailTypeFolder(procedureId As Guid, mailType As MailTypeEnum) As String

      ' Each mail type's folder sits directly under the procedure's correspondence folder. For
      ' example, Inbox maps to its "Входящие" subfolder.
      Dim corespondenceFolder As String = FileStorageBO.CreateCorespondenceFolder(procedureId, Nothing)

      Dim path As String

      Select Case mailType
         Case MailTypeEnum.MailIn
            path = IO.Path.Combine(corespondenceFolder, "Входящие")
         Case MailTypeEnum.MailOut
            path = IO.Path.Combine(corespondenceFolder, "Исходящие")
         Case MailTypeEnum.MailAgreement
            path = IO.Path.Combine(corespondenceFolder, "Договоры")
         Case MailTypeEnum.MailOrder
            path = IO.Path.Combine(corespondenceFolder, "Приказы")
         Case MailTypeEnum.MailOther
            path = IO.Path.Combine(corespondenceFolder, "Прочие")
         ' Any type not listed here yields an empty string, not a folder. GetOrCreateCaseFolder
         ' passes this result straight to DirectoryInfo, so pass only the five listed types.
         Case Else
            path = String.Empty
      End Select


      Return path
   End Function

   ''' <summary>
   ''' Возвращает путь к папке дела внутри папки корреспонденции
   ''' </summary>
   Public Shared Function GetOrCreateCaseFolder(procedureId As Guid, caseId As Guid, mailType As MailTypeEnum, createIfNotExists As Boolean) As String

      Dim rootFolder = GetMailTypeFolder(procedureId, mailType)

      Dim directory As DirectoryInfo = New DirectoryInfo(rootFolder)

      ' The search pattern is the case id itself, and the exact name check keeps only a folder
      ' named exactly that. A mail type folder that does not exist yet holds no case folder.
      Dim findedFolder As DirectoryInfo = If(directory.Exists, directory.GetDirectories(caseId.ToString()).FirstOrDefault(Function(folder) folder.Name = caseId.ToString()), Nothing)

      Dim subfolder As String

      If findedFolder Is Nothing Then
         ' If nothing is found and creation is not requested, an empty string means "no folder".
         If createIfNotExists Then
            directory.CreateSubdirectory(caseId.ToString())
            subfolder = System.IO.Path.Combine(rootFolder, caseId.ToString())
         Else
            subfolder = String.Empty
         End If
      Else
         subfolder = findedFolder.FullName
      End If

      Return subfolder
   End Function

End Class
End Namespace
