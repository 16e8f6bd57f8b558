Imports System.Drawing
Imports System.IO

Namespace BO.Mail

    ''' <summary>
    ''' A file shown in an attachment list (letters, procedure and estate attachments): the list shows
    ''' its name, the preview box its picture, and Save copies it into a file-storage folder.
    ''' </summary>
    Public Class ItemListFile

        ''' <summary>The kind of file as far as the preview needs it; the picture kind goes by several names.</summary>
        Public Enum FileTypes
            Other = 0
            Image = 1
            ftBitmap = Image
            pfFile = Image
            TEXTUAL = Image
        End Enum

        Private Shared ReadOnly ImageExtensions As String() = {".bmp", ".jpg", ".jpeg", ".png", ".gif", ".tif", ".tiff"}

        Private _fullFilePath As String

        Public Sub New(ByVal fullFilePath As String)
            _fullFilePath = Path.GetFullPath(fullFilePath)
        End Sub

        Public ReadOnly Property FullFilePath As String
            Get
                Return _fullFilePath
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Return Path.GetFileName(_fullFilePath)
            End Get
        End Property

        ''' <summary>The folder that holds the file.</summary>
        Public ReadOnly Property FilePath As String
            Get
                Return Path.GetDirectoryName(_fullFilePath)
            End Get
        End Property

        Public ReadOnly Property FileType As FileTypes
            Get
                If ImageExtensions.Contains(Path.GetExtension(_fullFilePath).ToLowerInvariant()) Then
                    Return FileTypes.Image
                End If
                Return FileTypes.Other
            End Get
        End Property

        ''' <summary>The picture of an image file, read without keeping the file open; Nothing when it can't be read.</summary>
        Public ReadOnly Property AFile As Image
            Get
                Try
                    Using stream As New FileStream(_fullFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        Using picture = Image.FromStream(stream)
                            Return New Bitmap(picture)
                        End Using
                    End Using
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is UnauthorizedAccessException
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Copies the file into the folder (created when missing) and from then on stands for the copy.
        ''' A different file of the same name already there is kept: the copy gets the first free name "name (n).ext".
        ''' </summary>
        Public Sub Save(ByVal folderPath As String)
            Directory.CreateDirectory(folderPath)
            Dim target = Path.Combine(folderPath, FileName)
            If String.Equals(Path.GetFullPath(target), _fullFilePath, StringComparison.OrdinalIgnoreCase) Then Return
            Dim n = 1
            While File.Exists(target)
                target = Path.Combine(folderPath, String.Format("{0} ({1}){2}", Path.GetFileNameWithoutExtension(FileName), n, Path.GetExtension(FileName)))
                n += 1
            End While
            File.Copy(_fullFilePath, target)
            _fullFilePath = Path.GetFullPath(target)
        End Sub

        Public Overrides Function ToString() As String
            Return FileName
        End Function

    End Class

End Namespace
