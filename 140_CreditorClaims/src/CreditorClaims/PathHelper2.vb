' Compares file system paths against well-known Windows folders and checks or cleans file names
' using fixed character lists. Path comparison goes through PathsEqual, which compares the results
' of NormalizePath. The IsOutside methods use it to test a path against special folders. System
' and program folders are first reduced to their top-level folder by GetTopLevelFolder, while user
' folders are compared whole. All members are Shared and keep no state.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Namespace CreditorClaims
Public Class PathHelper2

    ''' <summary>Взять прародителя директории</summary>
    Public Shared Function GetTopLevelFolder(ByVal path As String) As String
        ' The loop climbs until the parent is the drive root. For example, C:\Windows\System32 has
        ' parent C:\Windows, which is not the root, so path becomes C:\Windows. Its parent C:\ is
        ' the root, so the loop stops and C:\Windows is returned.
        If (Not IsRootPath(path)) Then
            Dim parent = Directory.GetDirectoryRoot(path)
            While Not Directory.GetParent(path).FullName = parent
                path = Directory.GetParent(path).FullName
            End While
        End If

        Return path
    End Function

    Public Shared Function IsRootPath(ByVal path As String) As Boolean
        ' This is a plain, case-sensitive string comparison, not PathsEqual, so the path must be
        ' spelled exactly as GetDirectoryRoot returns it.
        IsRootPath = path = Directory.GetDirectoryRoot(path)
    End Function

    Public Shared Function IsOutsideSystemFolder(ByVal path As String) As Boolean
        If path <> String.Empty Then
            ' Only the top-level folder itself matches. With C:\Windows as that folder,
            ' C:\Windows\Temp is still treated as outside. An empty path is also treated as
            ' outside.
            IsOutsideSystemFolder = Not (PathsEqual(path, GetTopLevelFolder(Environment.GetFolderPath(Environment.SpecialFolder.System))))
        Else
            Return True
        End If
    End Function

    Public Shared Function IsOutsideProgramFiles(ByVal path As String) As Boolean
        If path <> String.Empty Then
            ' And does not short-circuit, so all three folders are resolved. A match with any one
            ' of them makes the result False.
            IsOutsideProgramFiles = Not (PathsEqual(path, GetTopLevelFolder(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)))) And _
               Not (PathsEqual(path, GetTopLevelFolder(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles)))) And _
               Not (PathsEqual(path, GetTopLevelFolder(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))))
        Else
            Return True
        End If
    End Function

    Public Shared Function IsOutsideUserFolders(ByVal path As String) As Boolean
        If path <> String.Empty Then
            ' User folders are compared whole, without reducing them to a top-level folder.
            IsOutsideUserFolders = Not (PathsEqual(path, Environment.GetFolderPath(Environment.SpecialFolder.Personal))) And
               Not (PathsEqual(path, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))) And
               Not (PathsEqual(path, Environment.GetFolderPath(Environment.SpecialFolder.Desktop)))
        Else
            Return True
        End If
    End Function

    ''' <summary>Взять прародителя директории или возвращает корень диска,если диск не содержит директории</summary>
    ''' <param name="path">Путь к файлу или директории</param>
    Public Shared Function GetParentOrSelf(ByVal path As String) As String

        ' A drive root has no parent, so it is returned as is. Any other path gets its immediate
        ' parent, one level up.
        If (IsRootPath(path) = True) Then
            Return path
        Else
            Dim directoryName As String = Directory.GetParent(path).FullName
            Return Directory.GetParent(path).FullName
        End If

    End Function

    Public Shared Function PathsEqual(ByVal path1 As String, ByVal path2 As String) As Boolean
        If NormalizePath(path1) = NormalizePath(path2) Then
            PathsEqual = True
        Else
            PathsEqual = False
        End If

    End Function

    Public Shared Function NormalizePath(ByVal path As String) As String

        ' For example, C:/Data/ becomes C:\Data\, then C:\Data, then c:\data. Only one trailing
        ' separator is dropped, so C:\ ends as c:.
        Dim ToReturn As String = path.Replace("/", "\")

        ' The empty check keeps Substring(0, -1) from running, since LastIndexOf returns -1 and
        ' Length - 1 is also -1.
        If path <> String.Empty AndAlso ToReturn.LastIndexOf("\") = ToReturn.Length - 1 Then
            ToReturn = ToReturn.Substring(0, ToReturn.Length - 1)
        End If

        Return ToReturn.ToLower
    End Function

    Public Shared Sub ThrowIf(ByVal condition As Boolean, ByVal message As String)
        If condition = True Then
            Throw New ApplicationException(message)
        End If
    End Sub

    ''' <summary>
    ''' A new array is built on each read. These characters are rejected only in the last position.
    ''' </summary>
    Public Shared ReadOnly Property InvalidLastFileNameChars() As Char()
        Get
            ' можно добавить ещё что либо
            Return New Char() {" "c, "."c}
        End Get
    End Property

    Public Shared Function DoesNotEndWithSeparator(ByVal fileName As String) As Boolean
        Dim invalidChars As Char() = New Char() {"\"c, "/"c, ":"c}
        ' For an empty name, LastIndexOfAny gives -1, which equals Length - 1, so an empty name
        ' returns False.
        If fileName.LastIndexOfAny(invalidChars) = fileName.Length - 1 Then Return False
        Return True
    End Function

    Public Shared Function IsValidFileName(ByVal fileName As String) As Boolean
        Dim toreturn As Boolean
        Dim invalidChars As Char() = New Char() {"*"c, "?"c, """"c, "<"c, ">"c, "|"c}
        ' For the same reason, an empty name is invalid here. Separators and colons are not in the
        ' list, so a full path can pass.
        If fileName.IndexOfAny(invalidChars) >= 0 Or fileName.LastIndexOfAny(InvalidLastFileNameChars) = fileName.Length - 1 Then
            toreturn = False
        Else : toreturn = True
        End If

        Return toreturn
    End Function

    ''' <summary>
    ''' The same six characters are swapped one for one, so the length is kept; then CR and LF are
    ''' removed entirely. For example, "a?b" with CR LF and '_' becomes "a_b".
    ''' </summary>
    Public Shared Function ReplaceInvalidFileNameChars(ByVal fileName As String, ByVal replaced_char As Char) As String
        Dim buffer As New StringBuilder
        Dim invalidChars As Char() = New Char() {"*"c, "?"c, """"c, "<"c, ">"c, "|"c}
        For Each c As Char In fileName
            If Array.Exists(Of Char)(invalidChars, Function(s As Char) s.CompareTo(c) = 0) Then
                buffer.Append(replaced_char)
            Else : buffer.Append(c)
            End If
        Next
        ' удалим строки перевода страниц
        Return Regex.Replace(Regex.Replace(buffer.ToString, "\r", ""), "\n", "")
    End Function

End Class
End Namespace
