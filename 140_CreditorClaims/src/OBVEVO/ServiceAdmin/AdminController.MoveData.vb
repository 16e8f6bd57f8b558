Namespace OBVEVO.ServiceAdmin
    Partial Public Class AdminController
        Partial Public Class MoveData

            ''' <summary>Copies the folder with all it holds into targetRoot under its own name; files already there are overwritten.</summary>
            Private Sub CopyFiles(sourceFolder As String, targetRoot As String)
                Dim name As String = System.IO.Path.GetFileName(sourceFolder.TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar))
                My.Computer.FileSystem.CopyDirectory(sourceFolder, System.IO.Path.Combine(targetRoot, name), True)
            End Sub
        End Class
    End Class
End Namespace
