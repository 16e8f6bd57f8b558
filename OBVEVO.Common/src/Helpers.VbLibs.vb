Imports System.Runtime.InteropServices

''' <summary>
''' Pictures of the program: images embedded in an assembly, coloured circles for marks.
''' </summary>
Public NotInheritable Class ImageHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The image embedded in the type's assembly under the type's namespace; Nothing when the assembly has no such image.
    ''' </summary>
    Public Shared Function LoadImageFromResource(resourceType As Type, imageName As String) As Image
        If String.IsNullOrEmpty(imageName) Then Return Nothing
        Dim stream As Stream = resourceType.Assembly.GetManifestResourceStream(resourceType, imageName)
        If stream Is Nothing Then Return Nothing
        ' The stream stays open: the image reads from it as long as it is in use.
        Return Image.FromStream(stream)
    End Function

    ''' <summary>
    ''' A filled circle of the colour in a square image of the diameter, with a darker border of the given
    ''' width (0 - no border).
    ''' </summary>
    Public Shared Function DrawCirle(color As Color, diameter As Integer, border As Integer) As Image
        Dim bitmap As New Bitmap(diameter, diameter)
        Using g As Graphics = Graphics.FromImage(bitmap)
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            g.Clear(Color.Transparent)
            Using fill As New SolidBrush(color)
                g.FillEllipse(fill, 0, 0, diameter - 1, diameter - 1)
            End Using
            If border > 0 AndAlso color.A > 0 Then
                Using pen As New Pen(ControlPaint.Dark(color), border)
                    g.DrawEllipse(pen, 0, 0, diameter - 1, diameter - 1)
                End Using
            End If
        End Using
        Return bitmap
    End Function

    ''' <summary>The circle of a colour code such as "#FF8000".</summary>
    Public Shared Function DrawCirle(colorCode As String, diameter As Integer, border As Integer) As Image
        Return DrawCirle(ColorTranslator.FromHtml(colorCode), diameter, border)
    End Function

End Class

''' <summary>
''' Weak references to the program's windows and controls, kept to find those that stay alive after closing.
''' </summary>
Public NotInheritable Class WeakReferences

    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(GetType(WeakReferences))
    Private Shared ReadOnly _instance As New WeakReferences()
    Private ReadOnly _references As New List(Of WeakReference)

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance As WeakReferences
        Get
            Return _instance
        End Get
    End Property

    Public Sub Add(target As Object)
        SyncLock _references
            _references.RemoveAll(Function(r) Not r.IsAlive)
            _references.Add(New WeakReference(target))
        End SyncLock
    End Sub

    Public Function Contains(target As Object) As Boolean
        SyncLock _references
            Return _references.Any(Function(r) r.Target Is target)
        End SyncLock
    End Function

    ''' <summary>Writes the types of the objects still alive to the log.</summary>
    Public Sub Print()
        SyncLock _references
            For Each group In _references.Select(Function(r) r.Target).Where(Function(t) t IsNot Nothing).GroupBy(Function(t) t.GetType().FullName)
                log.InfoFormat("{0}: {1}", group.Key, group.Count())
            Next
        End SyncLock
    End Sub

End Class

''' <summary>
''' Windows functions the program calls.
''' </summary>
Public Module WinAPI

    <DllImport("user32.dll", CharSet:=CharSet.Auto)>
    Public Function SendMessage(hWnd As IntPtr, msg As Integer, wParam As Integer, lParam As Integer) As IntPtr
    End Function

    <DllImport("uxtheme.dll", CharSet:=CharSet.Unicode)>
    Public Function GetCurrentThemeName(pszThemeFileName As System.Text.StringBuilder, dwMaxNameChars As Integer,
                                        pszColorBuff As System.Text.StringBuilder, cchMaxColorChars As Integer,
                                        pszSizeBuff As System.Text.StringBuilder, cchMaxSizeChars As Integer) As Integer
    End Function

    ''' <summary>
    ''' Free space of the disk holding the folder: for the user, in all, and free in all, in bytes
    ''' (the drive's figures, as the Windows function gives them).
    ''' </summary>
    Public Function GetDiskFreeSpaceEx(directoryName As String, ByRef freeBytesAvailable As Long, ByRef totalNumberOfBytes As Long, ByRef totalNumberOfFreeBytes As Long) As Boolean
        Try
            Dim drive As New DriveInfo(Path.GetPathRoot(Path.GetFullPath(directoryName)))
            freeBytesAvailable = drive.AvailableFreeSpace
            totalNumberOfBytes = drive.TotalSize
            totalNumberOfFreeBytes = drive.TotalFreeSpace
            Return True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is UnauthorizedAccessException
            Return False
        End Try
    End Function

    ''' <summary>The 32-bit value of a low and a high word (a point in a window message).</summary>
    Public Function MakeLong(low As Integer, high As Integer) As Integer
        Return (high << 16) Or (low And &HFFFF)
    End Function

End Module
