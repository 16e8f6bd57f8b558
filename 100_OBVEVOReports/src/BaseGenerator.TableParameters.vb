' Builds the value for one table-style template parameter and adds it as a row to the caller's
' props table. For the data sources it recognises, it builds a WHERE filter from the generator's
' current identifiers, reads one column with a scalar query, and formats the result as text. Any
' other data source is passed to PrepareTableParameterEx instead. Empty results become
' placeholders. Dates are formatted according to the column name, the assembly id and a document
' flag. Any exception is logged and reported through ParameterNotFound instead of being rethrown.
Imports System.Text
Imports log4net
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports OBVEVO.Reports.CS
Imports OBVEVO.Common.CS
Imports OBVEVO.Data.CS
Imports OBVEVO.Domain
Imports OBVEVO.FM
Imports OBVEVO.Data.DAO

Imports com.Morpher.Ws3.Client
Imports Newtonsoft.Json

Partial Public MustInherit Class BaseGenerator

    Private log As ILog

#Region "события"
    ''' <summary>
    ''' Raised with "datasource.dataname" when filling a parameter throws, so subscribers learn
    ''' which value could not be produced.
    ''' </summary>
    Public Event ParameterNotFound As ParameterNotFoundEventHandler
#End Region

    Private Sub PrepareTableParameter(ByVal assemblyId As Guid, _
                                      ByVal tableParams As InternalDS.PropsDataTable, _
                                      ByVal templateParam As ParamsDS.ParamsRow)

        Try
            Dim criteriaBuilder As New StringBuilder()

            ' Upper-casing makes the source match case-insensitive, but the criteria below still
            ' use the original datasource text as the column qualifier.
            Select Case templateParam.datasource.ToUpper()
                Case "ASSEMBLYDATES"
                    ' With no cached assembly the builder stays empty, so no query runs and the
                    ' value falls through to a placeholder.
                    If CurrentAssemblyCache IsNot Nothing Then
                        criteriaBuilder.AppendFormat("{0}.assembly_id='{1}'", templateParam.datasource, Util.FormatGuid(CurrentAssemblyCache.assembly_id))
                    End If
                Case "MANAGER"
                    If ManagerID <> Guid.Empty Then
                        criteriaBuilder.AppendFormat("{0}.manager_id='{1}'", templateParam.datasource, Util.FormatGuid(ManagerID))
                    End If
                ' Each identifier that is set adds one condition, and " AND " goes in only when
                ' the builder already holds text. For example, with only procedure and deptor set
                ' the result is "src.procedure_id='…' AND src.deptor_id='…'", with no leading AND.
                Case "MANAGERPROCEDURE"

                    If ManagerID <> Guid.Empty Then
                        criteriaBuilder.AppendFormat("{0}.manager_id='{1}'", templateParam.datasource, Util.FormatGuid(ManagerID))
                    End If
                    If ProcedureID <> Guid.Empty Then
                        If criteriaBuilder.Length > 0 Then
                            criteriaBuilder.Append(" AND ")
                        End If

                        criteriaBuilder.AppendFormat("{0}.procedure_id='{1}'", templateParam.datasource, Util.FormatGuid(ProcedureID))
                    End If

                    If DeptorID <> Guid.Empty Then
                        If criteriaBuilder.Length > 0 Then
                            criteriaBuilder.Append(" AND ")
                        End If
                        criteriaBuilder.AppendFormat("{0}.deptor_id='{1}'", templateParam.datasource, Util.FormatGuid(DeptorID))
                    End If
                Case "PROCEDURELIST"
                    If ProcedureID <> Guid.Empty Then
                        criteriaBuilder.AppendFormat("{0}.procedure_id='{1}'", templateParam.datasource, Util.FormatGuid(ProcedureID))
                    End If
                Case "DEPTOR"
                    If DeptorID <> Guid.Empty Then
                        criteriaBuilder.AppendFormat("{0}.deptor_id='{1}'", templateParam.datasource, Util.FormatGuid(DeptorID))
                    End If
                Case Else
                    ' The early Return skips the query, the formatting and the row insertion here,
                    ' so adding the row is left to PrepareTableParameterEx.
                    PrepareTableParameterEx(assemblyId, tableParams, templateParam)
                    Return
            End Select

            Dim systemDAO As New SystemDAO(DB.g_Connection)
            Dim propValue As Object = Nothing
            ' Empty criteria mean no relevant identifier was set, so the query is skipped rather
            ' than run unfiltered, and propValue stays Nothing.
            If Not String.IsNullOrEmpty(criteriaBuilder.ToString()) Then
                propValue = systemDAO.ExecuteScalar(String.Format("SELECT {0} FROM {1} WHERE {2}", templateParam.dataname, templateParam.datasource, criteriaBuilder))
            End If

            ' This string comparison is case-sensitive, unlike the Select above. When the first
            ' manager-procedure row has an email, it replaces whatever the query returned.
            If templateParam.datasource = "manager" AndAlso templateParam.dataname = "email" AndAlso
               String.IsNullOrEmpty(GetFirstManagerProcedureRow.manager_email) = False Then
                ' у арбитражного управляющего может быть больше одой процедуры
                ' в таких случаях выводим в письме первую найденную процедуру
                propValue = GetFirstManagerProcedureRow.manager_email
            End If

            ' DBNull (null column) and Nothing (no row, or query skipped) are treated alike. The
            ' next session date gets a blank line, publication dates get the minimum date in full
            ' format, and everything else gets a dash.
            If IsDBNull(propValue) OrElse propValue Is Nothing Then

                Select Case templateParam.dataname
                    Case "next_session_date"
                        propValue = "________________"
                    Case "publication_date", "fedresurs_date"
                        propValue = Util.GetDate(Util.MinDate, Util.DateFormat.Full)
                    Case Else
                        propValue = "-"
                End Select

            ElseIf IsDate(propValue) AndAlso
                templateParam.dataname <> "okved" AndAlso
                   templateParam.dataname <> "inventory_data" AndAlso
                      templateParam.dataname <> "estimate_data" Then

                'добавляем два символа года к концу даты
                If (templateParam.dataname = "procedure_start" AndAlso (assemblyId = Util.ConvertLongToGuid(10375) OrElse
                   assemblyId = Util.ConvertLongToGuid(188) OrElse
                   assemblyId = Util.ConvertLongToGuid(10212) OrElse
                   assemblyId = Util.ConvertLongToGuid(10616) OrElse assemblyId = Util.ConvertLongToGuid(10617))) OrElse
                   (templateParam.dataname = "publication_date" AndAlso
                    (assemblyId = Util.ConvertLongToGuid(10378) OrElse
                    assemblyId = Util.ConvertLongToGuid(10401))) Then
                    ' For procedure_start or publication_date on the listed assembly ids, the
                    ' culture's short date is followed by " г.".
                    propValue = CType(propValue, DateTime).ToShortDateString() & " г."
                ElseIf templateParam.dataname = "next_session_date" Then
                    Dim nextSessionTime As String = String.Empty
                    Dim nextSessionDate As String = String.Empty
                    Dim nextSessionDateParsed As DateTime
                    ' The date goes through its string form and is parsed back. If that parse
                    ' fails, both parts stay empty and only the literal separators are output.
                    If DateTime.TryParse(CType(propValue, DateTime).ToString(), nextSessionDateParsed) Then


                        If IsDocumentWitNextSessionDateTimeInWords Then
                            nextSessionDate = Util.GetDate(nextSessionDateParsed, Util.DateFormat.Full)
                            ' Hours and minutes are padded to two digits, so 9:05 becomes "09
                            ' часов 05 минут", which follows the full-format date after " в ".
                            nextSessionTime = nextSessionDateParsed.Hour.ToString().PadLeft(2, "0"c) & " часов " & nextSessionDateParsed.Minute.ToString().PadLeft(2, "0"c) & " минут"
                            propValue = String.Format("{0} в {1}", nextSessionDate, nextSessionTime)
                        Else
                            nextSessionDate = nextSessionDateParsed.ToShortDateString()
                            nextSessionTime = Util.GetTime(nextSessionDateParsed)
                            propValue = String.Format("{0} г. в {1}", nextSessionDate, nextSessionTime)
                        End If

                    Else
                        propValue = String.Format("{0} г. в {1}", nextSessionDate, nextSessionTime)
                    End If
                Else
                    ' Every other date value is rendered in Util.GetDate's full format.
                    propValue = Util.GetDate(CType(propValue, DateTime), Util.DateFormat.Full)
                End If
            End If
            ' CStr turns the formatted value into the stored text. The row keeps the template's
            ' names, type, id and visibility, and the flag before visibility is always True on
            ' this path.
            tableParams.AddPropsRow(assemblyId, _
                                          templateParam.datasource, _
                                          templateParam.dataname, _
                                          templateParam.name, _
                                          templateParam.type, _
                                          CStr(propValue), _
                                          templateParam.param_id, _
                                          True, _
                                          templateParam.visible)

        Catch ex As Exception
            log.Error("Error", ex)
            ' The event argument names the failed parameter as datasource and dataname joined by a
            ' dot. No row is added for it.
            RaiseEvent ParameterNotFound(Me, New ParameterNotFoundEventArgs(String.Concat(templateParam.datasource, ".", templateParam.dataname)))
        End Try
    End Sub
End Class
