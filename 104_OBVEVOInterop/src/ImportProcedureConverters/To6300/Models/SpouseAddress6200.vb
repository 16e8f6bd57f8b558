' Holds a spouse's address as it moves through JSON, with the nullable region code kept apart from
' the text parts. FullAddress is computed from the text parts and is also written out when the
' object is serialized.
Imports System.Collections.Generic
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace OBVEVO.Interop.ImportProcedureConverters.To6300.Models
    Friend Class SpouseAddress6200
        <JsonProperty("postIndex")>
        Public Property PostIndex As String

        <JsonProperty("region")>
        Public Property Region As String

        <JsonProperty("city")>
        Public Property City As String

        <JsonProperty("aaddress")>
        Public Property AAddress As String

        <JsonProperty("regionCode")>
        Public Property RegionCode As Integer?

        <JsonProperty("fullAddress")>
        Public ReadOnly Property FullAddress As String
            Get

                ' Null or empty parts are skipped, so no doubled separators appear, and RegionCode
                ' is never included. For example, PostIndex "123456", Region empty, City "X" and
                ' AAddress "Y" give "123456, X, Y"; if every part is empty, the result is an empty
                ' string.
                Dim list As New List(Of String)

                If Not String.IsNullOrEmpty(PostIndex) Then
                    list.Add(PostIndex)
                End If

                If Not String.IsNullOrEmpty(Region) Then
                    list.Add(Region)
                End If

                If Not String.IsNullOrEmpty(City) Then
                    list.Add(City)
                End If

                If Not String.IsNullOrEmpty(AAddress) Then
                    list.Add(AAddress)
                End If

                Return String.Join(", ", list)

            End Get
        End Property
    End Class
End Namespace
