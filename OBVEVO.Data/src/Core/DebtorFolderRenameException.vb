''' <summary>
''' A debtor's folder in the file store could not be renamed after the debtor's name changed
''' (FileStorageBO.RenameDebtorFolders): the folder of the new name is there already, or the move
''' failed (the inner exception).
''' </summary>
Public Class DebtorFolderRenameException
    Inherits Exception

    Public ReadOnly Property OldFolderName As String
    Public ReadOnly Property NewFolderName As String

    Public Sub New(ByVal oldFolderName As String, ByVal newFolderName As String, ByVal innerException As Exception)
        MyBase.New(String.Format("Папка «{0}» не переименована в «{1}».", oldFolderName, newFolderName), innerException)
        Me.OldFolderName = oldFolderName
        Me.NewFolderName = newFolderName
    End Sub

End Class
