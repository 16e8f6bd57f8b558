' Two tables pair integer codes with Russian titles, one for outgoing requests and one for
' responses to them. The same code names a request and its response, so a single code can fetch
' both titles. NormalizeRequestType leaves a code unchanged unless it is the court-petition type,
' which it turns into 0. Code 0 carries the title "Другое" in both tables. All members are shared,
' so callers use the class without creating an instance.
Namespace App.Payments
''' <summary>
''' Only shared members are declared here, so the class works as a static holder of lookup data and
''' one helper.
''' </summary>
Public Class RequestCodes
   ''' <summary>
   ''' Holds 35 pairs whose keys run from 0 to 34, each exactly once. The pairs are not stored in
   ''' key order: index 1 holds key 34 and index 8 holds key 33. Code that looks up a title must
   ''' therefore match on Key, not use the code as an array index.
   ''' </summary>
   Public Shared RequestTitles() As KeyValuePair(Of Integer, String) = New KeyValuePair(Of Integer, String)() _
    {New KeyValuePair(Of Integer, String)(0, "Другое"), _
    New KeyValuePair(Of Integer, String)(34, "Возражения на требование кредитора"), _
    New KeyValuePair(Of Integer, String)(1, "Запрос в ФНС"), _
     New KeyValuePair(Of Integer, String)(2, "Запрос в ГИБДД"), _
     New KeyValuePair(Of Integer, String)(3, "Запрос в банк"), _
     New KeyValuePair(Of Integer, String)(4, "Запрос в Росреестр"), _
     New KeyValuePair(Of Integer, String)(5, "Запрос в ФСС"), _
     New KeyValuePair(Of Integer, String)(6, "Запрос в ПФ"), _
     New KeyValuePair(Of Integer, String)(33, "Запрос в СФР"), _
     New KeyValuePair(Of Integer, String)(7, "Запрос в ССП"), _
     New KeyValuePair(Of Integer, String)(8, "Запрос в ГИМС"), _
     New KeyValuePair(Of Integer, String)(9, "Запрос в Гостехнадзор"), _
     New KeyValuePair(Of Integer, String)(10, "Запрос в Росимущество"), _
     New KeyValuePair(Of Integer, String)(11, "Запрос руководителю"), _
     New KeyValuePair(Of Integer, String)(12, "Уведомление в Росреестр"), _
     New KeyValuePair(Of Integer, String)(13, "Запрос должнику"), _
     New KeyValuePair(Of Integer, String)(14, "Запрос в ЕГРН"), _
     New KeyValuePair(Of Integer, String)(15, "Запрос в ЗАГС"), _
     New KeyValuePair(Of Integer, String)(16, "Запрос в БТИ"), _
     New KeyValuePair(Of Integer, String)(17, "Запрос в Роспатент"), _
     New KeyValuePair(Of Integer, String)(18, "Запрос в ломбард"), _
     New KeyValuePair(Of Integer, String)(19, "Запрос в Службу занятости"), _
     New KeyValuePair(Of Integer, String)(20, "Запрос в Администрацию"), _
     New KeyValuePair(Of Integer, String)(21, "Запрос работодателю"), _
     New KeyValuePair(Of Integer, String)(22, "Запрос в Ростехнадзор"), _
     New KeyValuePair(Of Integer, String)(23, "Запрос в Росавиацию"), _
     New KeyValuePair(Of Integer, String)(24, "Запрос в БКИ"), _
     New KeyValuePair(Of Integer, String)(25, "Запрос в АО ""НСИС"""), _
     New KeyValuePair(Of Integer, String)(26, "Запрос в Росгвардию"), _
     New KeyValuePair(Of Integer, String)(27, "Запрос в УВМ"), _
     New KeyValuePair(Of Integer, String)(28, "Запрос в ЕГРЮЛ"), _
     New KeyValuePair(Of Integer, String)(29, "Запрос депозитарию"), _
     New KeyValuePair(Of Integer, String)(30, "Запрос регистратору ценных бумаг"), _
   New KeyValuePair(Of Integer, String)(31, "Запрос в ЦККИ"), _
   New KeyValuePair(Of Integer, String)(32, "Ходатайство в суд")}

   ''' <summary>
   ''' Holds 34 pairs that use the same keys as RequestTitles except 32. A request with code 32
   ''' therefore has no response title here, and a search for that key finds nothing. As in the
   ''' request table, keys 34 and 33 sit out of numeric order.
   ''' </summary>
   Public Shared ResponseTitles() As KeyValuePair(Of Integer, String) = New KeyValuePair(Of Integer, String)() _
    {New KeyValuePair(Of Integer, String)(0, "Другое"), _
      New KeyValuePair(Of Integer, String)(34, "Заявление о включении в РТК"), _
      New KeyValuePair(Of Integer, String)(1, "Ответ на запрос в ФНС"), _
     New KeyValuePair(Of Integer, String)(2, "Ответ на запрос в ГИБДД"), _
     New KeyValuePair(Of Integer, String)(3, "Ответ на запрос в банк"), _
     New KeyValuePair(Of Integer, String)(4, "Ответ на запрос в Росреестр"), _
     New KeyValuePair(Of Integer, String)(5, "Ответ на запрос в ФСС"), _
     New KeyValuePair(Of Integer, String)(6, "Ответ на запрос в ПФ"), _
     New KeyValuePair(Of Integer, String)(33, "Ответ на запрос в СФР"), _
     New KeyValuePair(Of Integer, String)(7, "Ответ на запрос в ССП"), _
     New KeyValuePair(Of Integer, String)(8, "Ответ на запрос в ГИМС"), _
     New KeyValuePair(Of Integer, String)(9, "Ответ на запрос в Гостехнадзор"), _
     New KeyValuePair(Of Integer, String)(10, "Ответ на запрос в Росимущество"), _
     New KeyValuePair(Of Integer, String)(11, "Ответ на запрос руководителю"), _
     New KeyValuePair(Of Integer, String)(12, "Ответ на уведомление в Росреестр"), _
     New KeyValuePair(Of Integer, String)(13, "Ответ на запрос должнику"), _
     New KeyValuePair(Of Integer, String)(14, "Ответ на запрос в ЕГРН"), _
     New KeyValuePair(Of Integer, String)(15, "Ответ на запрос в ЗАГС"), _
     New KeyValuePair(Of Integer, String)(16, "Ответ на запрос в БТИ"), _
     New KeyValuePair(Of Integer, String)(17, "Ответ на запрос в Роспатент"), _
     New KeyValuePair(Of Integer, String)(18, "Ответ на запрос в ломбард"), _
     New KeyValuePair(Of Integer, String)(19, "Ответ на запрос в Службу занятости"), _
     New KeyValuePair(Of Integer, String)(20, "Ответ на запрос в Администрацию"), _
     New KeyValuePair(Of Integer, String)(21, "Ответ на запрос работодателю"), _
     New KeyValuePair(Of Integer, String)(22, "Ответ на запрос в Ростехнадзор"), _
     New KeyValuePair(Of Integer, String)(23, "Ответ на запрос в Росавиацию"), _
     New KeyValuePair(Of Integer, String)(24, "Ответ на запрос в БКИ"), _
     New KeyValuePair(Of Integer, String)(25, "Ответ на запрос в АО ""НСИС"""), _
     New KeyValuePair(Of Integer, String)(26, "Ответ на запрос в Росгвардию"), _
     New KeyValuePair(Of Integer, String)(27, "Ответ на запрос в УВМ"), _
     New KeyValuePair(Of Integer, String)(28, "Ответ на запрос в ЕГРЮЛ"), _
     New KeyValuePair(Of Integer, String)(29, "Ответ на запрос депозитарию"), _
     New KeyValuePair(Of Integer, String)(30, "Ответ на запрос регистратору ценных бумаг"), _
   New KeyValuePair(Of Integer, String)(31, "Ответ на запрос в ЦККИ")}

   ''' <summary>
   ''' Проверка типа запроса
   ''' </summary>
   ''' <param name="requestType"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Shared Function NormalizeRequestType _
    (ByVal requestType As Integer) _
   As Integer
      ' The variable starts at Undefined, so an integer that is not a declared member keeps that
      ' value. This avoids casting an arbitrary number into the enum.
      Dim enumGroupTitle As OBVEVO.Data.DBCommon.RequestTypeEnum = OBVEVO.Data.DBCommon.RequestTypeEnum.Undefined
      ' IsDefined tests the integer against the enum's declared members only. A number that
      ' matches no single member counts as not defined.
      If [Enum].IsDefined(GetType(OBVEVO.Data.DBCommon.RequestTypeEnum), requestType) Then
         enumGroupTitle = CType(requestType, OBVEVO.Data.DBCommon.RequestTypeEnum)
      End If

      ' The converted value is checked against PetitionToCourt from the
      ' OBVEVO.Domain.PacketRequest enum. This is a different enum from the DBCommon one that the
      ' value was cast to.
      If enumGroupTitle = OBVEVO.Domain.PacketRequest.RequestTypeEnum.PetitionToCourt _
      Then
         ' A court petition is folded into code 0, which both title tables label "Другое".
         Return 0
      Else
         ' Every other value comes back exactly as passed in, including numbers the enum does not
         ' define. The method therefore never rejects or changes unknown codes.
         Return requestType
      End If
   End Function


End Class
End Namespace
