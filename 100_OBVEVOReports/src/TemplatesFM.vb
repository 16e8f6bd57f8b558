''' <summary>
''' Manages Word template files in the user template folder set in Common.Settings: it picks unique
''' names, copies templates in, deletes them and builds display paths. New files get their name from
''' UserTemplateFileName, which falls back to GenerateTemplateFileName checked against the folder
''' listing. FullTemplateFileName places them, and CopyTemplateFile or File.Copy writes them. The
''' create, load, select and clone methods catch every exception, show it through
''' Common.Alert.ShowErrorBox and return Nothing. CopyTemplateFile and RemoveTemplate let exceptions
''' reach the caller.
''' </summary>
Public Class TemplatesFM
    ''' <summary>
    ''' Returns the full paths of all files in the folder, not bare names, which is the form
    ''' GenerateTemplateFileName compares against.
    ''' </summary>
    Public Shared Function TemplateFileNames() As String()
        Dim result As String() = System.IO.Directory.GetFiles( _
            Common.Settings.Instance.UserTemplateFolder, _
            "*.*" _
            )
        Return result
    End Function

    ''' <summary>
    ''' Uses name + ".doc" when it is a valid file name not yet in the folder. Otherwise it falls
    ''' back to a numbered name, so this path never picks an existing template's name. The match
    ''' checks whether that file already exists in the folder.
    ''' </summary>
    Public Shared Function UserTemplateFileName(ByVal name As String) As String
        Dim result As String = name + ".doc"
        If (FM.CommonFM.IsValidFileName(result) AndAlso _
            (Not System.IO.File.Exists(System.IO.Path.Combine(Common.Settings.Instance.UserTemplateFolder, result))) _
            ) Then
            Return result
        Else
            ' Fallback names use a fixed base and try the indexes 1 to 1000.
            Return GenerateTemplateFileName("Шаблон документа ", TemplateFileNames, 1000)
        End If
    End Function

    Public Shared Function GenerateTemplateFileName(ByVal BaseName As String, ByVal Names() As String, Optional ByVal MaxIndex As Integer = 1000) As String
        ' Example: if the folder holds "X 1.doc" and "X 2.doc" with base "X ", index 3 is the
        ' first free one and "X 3.doc" is returned.
        For i As Integer = 1 To MaxIndex
            Dim result As String = BaseName + CType(i, String) + ".doc"
            ' Array.IndexOf matches by exact, case-sensitive string equality on full paths. The
            ' folder string combined here must therefore equal the one the listing was built from.
            If (System.Array.IndexOf(Names, System.IO.Path.Combine(Common.Settings.Instance.UserTemplateFolder, result)) = -1) Then
                Return result
            End If
        Next
        ' When every index up to MaxIndex is taken, the bare BaseName is returned with no .doc
        ' extension.
        Return BaseName
    End Function

    ''' <summary>
    ''' isCustom False selects the example folder instead of the user folder. The name is appended
    ''' without any checks.
    ''' </summary>
    Public Shared Function FullTemplateFileName(ByVal templatename As String, Optional ByVal isCustom As Boolean = True) As String
        If (isCustom) Then
            Return System.IO.Path.Combine(Common.Settings.Instance.UserTemplateFolder, templatename)
        Else
            Return System.IO.Path.Combine(Common.Settings.Instance.UserTemplateExampleFolder, templatename)
        End If
    End Function

    ''' <summary>
    ''' Replaces the storage root with a placeholder and turns backslashes into slashes for display.
    ''' Replace acts on every occurrence of the root text, not only a prefix.
    ''' </summary>
    Public Shared Function VisibleTemplateFileName(ByVal templatename As String) As String
        Return FullTemplateFileName(templatename, True).Replace(Common.Settings.Instance.AConnectedFMRoot, "%ФАЙЛОВОЕ ХРАНИЛИЩЕ%").Replace("\", "/")
    End Function


    ''' <summary>
    ''' Copies the configured empty template under a fresh name. An empty name, or Nothing (which VB
    ''' compares as equal to String.Empty), returns Nothing without creating a file.
    ''' </summary>
    Public Shared Function CreateNewTemplateFile(ByVal name As String) As String
        Try
            If (name <> String.Empty) Then
                Dim result As String = UserTemplateFileName(name)
                CopyTemplateFile(Common.Settings.Instance.EmptyUserTemplateFile, FullTemplateFileName(result))
                Return result
            End If
        Catch ex As System.Exception
            Common.Alert.ShowErrorBox(ex, Nothing)
        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Overwrites any existing target, then sets the copy's attributes to Normal so a read-only
    ''' flag on it does not block later edits or deletion.
    ''' </summary>
    Public Shared Sub CopyTemplateFile(ByVal FileFrom As String, ByVal FileTo As String)
        System.IO.File.Copy(FileFrom, FileTo, True)
        System.IO.File.SetAttributes(FileTo, IO.FileAttributes.Normal)
    End Sub

    Public Shared Sub RemoveTemplate(ByVal templatename As String)
        If (templatename <> String.Empty) Then
            'Удаляем только нужный файл
            If (FM.CommonFM.IsValidFileName(templatename)) Then
                ' File.Delete fails on a read-only file, so the attributes are reset first. A
                ' missing file makes GetAttributes throw, and nothing here catches that.
                If (System.IO.File.GetAttributes(FullTemplateFileName(templatename)) <> IO.FileAttributes.Normal) Then
                    System.IO.File.SetAttributes(FullTemplateFileName(templatename), IO.FileAttributes.Normal)
                End If
                System.IO.File.Delete(FullTemplateFileName(templatename))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the new template's file name after the user picks a .doc file. It returns
    ''' String.Empty if the dialog is cancelled and Nothing after an error, so callers can tell the
    ''' three cases apart.
    ''' </summary>
    Public Shared Function LoadTemplate(ByVal name As String) As String
        Try
            Dim result As String = String.Empty
            Dim openFileDialog As New OpenFileDialog
            openFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            openFileDialog.Filter = "Word files (*.doc)|*.doc"
            openFileDialog.RestoreDirectory = True
            If (openFileDialog.ShowDialog() = DialogResult.OK) Then
                result = UserTemplateFileName(name)
                CopyTemplateFile(openFileDialog.FileName, FullTemplateFileName(result))
            End If
            Return result
        Catch ex As System.Exception
            Common.Alert.ShowErrorBox(ex, Nothing)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Makes the same copy without a dialog, from a path the caller already has, such as one from
    ''' SelectWordFile.
    ''' </summary>
    Public Shared Function LoadTemplate(ByVal filename As String, ByVal name As String) As String
        Try
            Dim result As String = UserTemplateFileName(name)
            CopyTemplateFile(filename, FullTemplateFileName(result))
            Return result
        Catch ex As System.Exception
            Common.Alert.ShowErrorBox(ex, Nothing)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Only returns the chosen path and copies nothing. A cancelled dialog and an error both give
    ''' Nothing.
    ''' </summary>
    Public Shared Function SelectWordFile() As String
        Try
            Dim openFileDialog As New OpenFileDialog
            openFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
            openFileDialog.Filter = "Word files (*.doc)|*.doc"
            openFileDialog.RestoreDirectory = True
            If (openFileDialog.ShowDialog() = DialogResult.OK) Then
                Return openFileDialog.FileName
            Else
                Return Nothing
            End If
        Catch ex As System.Exception
            Common.Alert.ShowErrorBox(ex, Nothing)
        End Try
        Return Nothing

    End Function


    ''' <summary>
    ''' The source is the row's own template and customdoc flag when it has no ref_document_id.
    ''' Otherwise it is the referenced document's template and custom flag.
    ''' </summary>
    Public Shared Function CloneTemplate(ByVal templatename As String, ByVal baseRow As OBVEVO.Data.DocumentGroupValuesDS.DocumentGroupValuesRow) As String
        Try
            Dim baseFileName As String
            If (baseRow.Isref_document_idNull) Then
                baseFileName = FullTemplateFileName(baseRow.template, baseRow.customdoc)
            Else
                ' Document(0) throws if the lookup returns no row. That exception is caught below
                ' and the method returns Nothing.
                Dim baseRowDoc As OBVEVO.Data.DocumentDS.DocumentRow = Data.BO.DocumentBO.GetById(baseRow.ref_document_id).Document(0)
                baseFileName = FullTemplateFileName(baseRowDoc.template, baseRowDoc.custom)
            End If
            Dim result As String = UserTemplateFileName(templatename)
            System.IO.File.Copy(baseFileName, FullTemplateFileName(result), True)
            ' Clears any read-only state on the copied file, as CopyTemplateFile does on its own
            ' path.
            Common.Util.SetNotReadOnly(FullTemplateFileName(result))
            Return result
        Catch ex As System.Exception
            Common.Alert.ShowErrorBox(ex, Nothing)
        End Try
        Return Nothing
    End Function

End Class
