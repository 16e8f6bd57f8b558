Imports System.IO

Namespace ManagerProcedureForms
    Public Class PathHelper2
        ''' <summary>
        ''' Получение полного имени топового каталога
        ''' </summary>
        ''' <param name="folder">Наименование каталога</param>
        ''' <returns>Полное имя корневого каталога</returns>
        Public Shared Function GetTopLevelFolder( _
            ByVal folder As String) As String
            ' Example: "C:\Windows\System32" has root "C:\", and the loop climbs until the parent
            ' is the root, giving "C:\Windows". A root path is returned unchanged.
            If (Not IsRootPath(folder)) Then
                Dim rootDir = Directory.GetDirectoryRoot(folder)
                Do While (Directory.GetParent(folder).FullName <> rootDir)
                    folder = Directory.GetParent(folder).FullName
                Loop
            End If

            Return folder
        End Function

        ''' <summary>
        ''' Проверка - является ли переданный каталог корневым
        ''' </summary>
        ''' <param name="folder">Наименование каталога</param>
        Public Shared Function IsRootPath( _
            ByVal folder As String) As Boolean
            ' This is an exact string comparison, so "C:\" is a root and "C:\Windows" is not.
            Return folder = Directory.GetDirectoryRoot(folder)
        End Function

        ''' <summary>
        ''' Проверка, что выбранная директория не равна каталогу Windows
        ''' </summary>
        ''' <param name="folder">Каталог, указанный пользователем</param>
        Public Shared Function IsOutsideSystemFolder( _
             ByVal folder As String) As Boolean

            Dim lndWindowsDir = Environment.GetFolderPath( _
                Environment.SpecialFolder.System)
            ' The System folder is reduced to its first level below the drive root, so the Windows
            ' folder itself is what gets compared.
            Dim WindowsDir = PathHelper2.GetTopLevelFolder(lndWindowsDir)

            ' An empty choice counts as outside. Only an exact match after NormalizePath is
            ' rejected; a subfolder differs as a string and returns True.
            If folder <> String.Empty Then
                Return Not PathHelper2.IsSamePath(folder, WindowsDir)
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Проверка, что выбранная директория не равна общесистемным каталогам
        ''' </summary>
        ''' <param name="folder">Каталог, указанный пользователем</param>
        Public Shared Function IsOutsideProgramFolders( _
             ByVal folder As String) As Boolean

            Dim ProgramFilesDir = PathHelper2.GetTopLevelFolder(Environment.GetFolderPath( _
                 Environment.SpecialFolder.ProgramFiles))

            Dim CommonProgramFilesDir = PathHelper2.GetTopLevelFolder(Environment.GetFolderPath( _
                 Environment.SpecialFolder.CommonProgramFiles))

            Dim CommonDocsDir = PathHelper2.GetTopLevelFolder(Environment.GetFolderPath( _
                 Environment.SpecialFolder.CommonApplicationData))

            If folder <> String.Empty Then
                ' Each special folder is first reduced to its first level below the root. And does
                ' not short-circuit, so all three are compared.
                Return Not PathHelper2.IsSamePath(folder, ProgramFilesDir) And _
                    Not PathHelper2.IsSamePath(folder, CommonProgramFilesDir) And _
                    Not PathHelper2.IsSamePath(folder, CommonDocsDir)
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Проверка, что выбранная директория не равна личным каталогам 
        ''' </summary>
        ''' <param name="folder">Каталог, указанный пользователем</param>
        Public Shared Function IsOutsideUserFolders( _
             ByVal folder As String) As Boolean

            ' Unlike the checks above, these folders are compared as returned, without reducing
            ' them to the top level.
            Dim PersonalDir = Environment.GetFolderPath( _
                 Environment.SpecialFolder.Personal)

            Dim AppdataDir = Environment.GetFolderPath( _
                 Environment.SpecialFolder.ApplicationData)

            Dim DesktopDir = Environment.GetFolderPath( _
                 Environment.SpecialFolder.Desktop)

            If folder <> String.Empty Then
                Return Not PathHelper2.IsSamePath(folder, PersonalDir) And _
                    Not PathHelper2.IsSamePath(folder, AppdataDir) And _
                    Not PathHelper2.IsSamePath(folder, DesktopDir)
            Else
                Return True
            End If
        End Function


        ''' <summary>
        ''' Получение родительского каталога
        ''' </summary>
        ''' <param name="folder">Наименование каталога</param>
        ''' <returns>Полное имя родительского каталога</returns>
        Public Shared Function GetParentOrSelf( _
              ByVal folder As String) As String
            ' A root has no parent, so it is returned as is.
            If (PathHelper2.IsRootPath(folder)) Then
                Return folder
            Else
                Dim lndParentDirName As String = Directory.GetParent(folder).FullName
                Return Directory.GetParent(folder).FullName
            End If
        End Function

        ''' <summary>
        ''' Проверка на совпадение каталога с другим каталогом
        ''' </summary>
        ''' <param name="where">Проверяемый каталог</param>
        ''' <param name="by">Каталог для сравнения</param>
        ''' <returns>Каталоги совпадают или нет</returns>
        Public Shared Function IsSamePath( _
            ByVal where As String, _
            ByVal by As String) As Boolean
            ' Comparison ignores case and slash direction and allows one trailing separator.
            If (PathHelper2.NormalizePath(where) = PathHelper2.NormalizePath(by)) Then
                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' Преобразование каталога в нижний регистр и удаление завершающего '\'
        ''' </summary>
        ''' <param name="folder">Преобразуемый каталог</param>
        ''' <returns>Преобразованный каталог</returns>
        Public Shared Function NormalizePath( _
            ByVal folder As String) As String
            Dim normalizedPath As String = folder.Replace("/", "\")
            ' The empty check stops Substring from getting a length of -1. Only one trailing
            ' separator is removed, so "C:/Windows/" becomes "c:\windows" and "C:\" becomes "c:".
            If folder <> String.Empty AndAlso normalizedPath.LastIndexOf("\") = normalizedPath.Length - 1 Then
                normalizedPath = normalizedPath.Substring(0, normalizedPath.Length - 1)
            End If
            Return normalizedPath.ToLower
        End Function

        ''' <summary>
        ''' Выбрасывает исключение с указанным сообщением, если условие истинно
        ''' </summary>
        ''' <param name="condition">Условие</param>
        ''' <param name="message">Сообщение об ошибке</param>
        Public Shared Sub ThrowIf( _
            ByVal condition As Boolean, _
            ByVal message As String)
            If (condition = True) Then
                Throw New ApplicationException(message)
            End If
        End Sub

        ''' <summary>
        ''' Запрещенные символы в конце имени файла
        ''' </summary>
        Public Shared ReadOnly Property InvalidLastFileNameChars() As Char()
            Get
                Return New Char() {Chr(32), Chr(46)}
            End Get
        End Property

        ''' <summary>
        ''' Проверка, что путь не заканчивается на недопустимый символ
        ''' </summary>
        ''' <param name="path">Путь</param>
        ''' <returns>True - не заканчивается, False - заканчивается</returns>
        Public Shared Function HasNoTrailingSeparator( _
            ByVal path As String _
            ) As Boolean
            Dim ProhibidedChars As Char() = {Chr(92), Chr(47), Chr(58)}
            ' An empty path gives -1 on both sides, so it counts as ending in a separator and
            ' returns False.
            If path.LastIndexOfAny( _
                ProhibidedChars) = path.Length - 1 Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Проверка, что путь не содержит запрещенных символов у файла
        ''' </summary>
        ''' <param name="path">Путь</param>
        ''' <returns>True - запрещенных символов нет, False - найдены</returns>
        Public Shared Function IsValidFileName( _
            ByVal path As String _
            ) As Boolean
            Dim ProhibidedChars As Char() = {Chr(42), Chr(63), Chr(34), Chr(60), _
                    Chr(62), Chr(124)}
            ' Or evaluates both sides. An empty name is rejected because LastIndexOfAny gives -1,
            ' which equals Length - 1.
            If path.IndexOfAny( _
                    ProhibidedChars) >= 0 _
                    Or path.LastIndexOfAny( _
                        PathHelper2.InvalidLastFileNameChars()) _
                        = path.Length - 1 Then
                Return False
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Замена запрещённых символов в путях на допустимый символ
        ''' </summary>
        ''' <param name="path">Путь</param>
        ''' <param name="replacement">Допустимый символ</param>
        ''' <returns>Строка без запрещённых символов</returns>
        Public Shared Function ReplaceInvalidChars( _
            ByVal path As String, _
            ByVal replacement As Char _
            ) As String
            Dim validPath = New System.Text.StringBuilder()
            ' Keep this list the same as the one in IsValidFileName.
            Dim ProhibidedChars As Char() = {Chr(42), Chr(63), Chr(34), Chr(60), _
                             Chr(62), Chr(124)}
            ' Each forbidden character becomes exactly one replacement character. Path separators
            ' are not in the list, so folder structure is kept.
            For Each c As Char In path
                If Array.Exists(Of Char)(ProhibidedChars, _
                    Function(ch) ch = c) Then
                    validPath.Append(replacement)
                Else
                    validPath.Append(c)
                End If
            Next

            Dim fromPathMainLogLines As String = validPath.ToString()

            Dim carriageReturnPattern = "\r"
            Dim lineFeedPattern = "\n"

            ' In a VB string "\r" and "\n" are two plain characters, but as regex patterns they
            ' match a carriage return and a line feed. Both are removed rather than replaced, so
            ' the result can be shorter than the input.
            Dim withoutLineBreaks = System.Text.RegularExpressions.Regex.Replace( _
                System.Text.RegularExpressions.Regex.Replace( _
                       fromPathMainLogLines, carriageReturnPattern, ""), lineFeedPattern, "")
            Return withoutLineBreaks
        End Function

    End Class
End Namespace
