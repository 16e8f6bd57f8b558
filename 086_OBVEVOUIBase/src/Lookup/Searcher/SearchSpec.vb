' Pairs a title with the dispatcher that runs revisioned search requests. ToString returns the
' title so lists display it, and RequestDispatcher stays settable after construction.
Imports OBVEVO.SharpUtils.AsyncSearch

Namespace Lookup.Searcher
''' <summary>
''' Параметры поиска
''' </summary>
''' <remarks></remarks>
Public Class SearchSpec
    Public Property RequestDispatcher As IRevisionedRequestDispatcher

    Private ReadOnly _title As String
    Public Sub New(ByVal title As String, ByVal dispatcher As IRevisionedRequestDispatcher)
        _title = title
        RequestDispatcher = dispatcher
    End Sub

    Public Overrides Function ToString() As String
        Return _title
    End Function
End Class
End Namespace
