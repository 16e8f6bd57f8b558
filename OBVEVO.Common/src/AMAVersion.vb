''' <summary>
''' A version of the program or of its database, as written ("3.120", "6.2.0.1"). Version holds the
''' parsed number when the text has two to four numeric parts, else Nothing.
''' </summary>
Public Class AMAVersion
    Private ReadOnly _text As String

    Public Sub New(text As String)
        _text = text
        Dim parts As Integer() = (From part In text.Split("."c) Where IsNumeric(part) Select CInt(part)).ToArray()
        Select Case parts.Length
            Case 2 : Version = New Version(parts(0), parts(1))
            Case 3 : Version = New Version(parts(0), parts(1), parts(2))
            Case 4 : Version = New Version(parts(0), parts(1), parts(2), parts(3))
        End Select
    End Sub

    Public ReadOnly Property Version As Version

    Public Overrides Function ToString() As String
        Return _text
    End Function
End Class

''' <summary>One release of the program: its version and date, the database version it needs and the script that brings the database there.</summary>
Public Class VersionRelease
    Public Sub New(appVersion As AMAVersion, dateRelease As Date, dbVersion As AMAVersion, nameScript As String)
        Me.APPVersion = appVersion
        Me.DateRelease = dateRelease
        Me.DBVersion = dbVersion
        Me.NameScript = nameScript
    End Sub

    Public ReadOnly Property APPVersion As AMAVersion
    Public ReadOnly Property DateRelease As Date
    Public ReadOnly Property DBVersion As AMAVersion
    Public ReadOnly Property NameScript As String
End Class
