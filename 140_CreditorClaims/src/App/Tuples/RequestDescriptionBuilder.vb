Imports OBVEVO.Data.BO
Imports OBVEVO.Data.DBCommon
Imports OBVEVO.Common
Imports OBVEVO.Data
Imports Slepov.Russian.Morpher
Imports GARTARO.NameDeclension.Core.MorpherDeclension.ExclusionWordsName
Imports OBVEVO.Domain.Declension

Namespace App.Tuples
''' <summary>
''' Формирование текста сообщения для ЭФРСБ по запросам
''' </summary>
''' <remarks></remarks>
Public Class RequestDescriptionBuilder

#Region " enums "

   ''' <summary>
   ''' Only Spouse and Former get their own wording. In the spouse helpers below, every value other
   ''' than Former is worded as a current spouse. Branches that test for Spouse or Former treat the
   ''' combined values like None.
   ''' </summary>
   Public Enum SpouseRelation
      ''' <summary>
      ''' Отсутствует
      ''' </summary>
      None = 0
      ''' <summary>
      ''' Супруг
      ''' </summary>
      Spouse = 1
      ''' <summary>
      ''' Бывший супруг
      ''' </summary>
      Former = 2
      ''' <summary>
      ''' Бывший супруг + Супруг (Земля)
      ''' </summary>
      SpouseAndFormer = 3
      ''' <summary>
      ''' Должник + Супруг (Земля)
      ''' </summary>
      DebtorAndSpouse = 4
      ''' <summary>
      ''' Должник + Бывший Супруг (Земля)
      ''' </summary>
      DebtorAndFormer = 5
      ''' <summary>
      ''' Иной вариант
      ''' </summary>
      Union = 6
   End Enum

#End Region

#Region " Константы "

   ''' <summary>
   ''' Названия органов, которые не склоняются в тексте сообщения
   ''' </summary>
   ''' <remarks></remarks>
   Public Shared AutoInsurersUnionNames As String() = New String() {"российский союз автостраховщиков"}

#End Region

#Region " Переменные "

   ''' <summary>
   ''' Кредитор
   ''' </summary>
   ''' <remarks></remarks>
   Private _managerCase As Guid

   ''' <summary>
   ''' Процедура
   ''' </summary>
   ''' <remarks></remarks>
   Private _managerProcedure As Guid

   ''' <summary>
   ''' Название кредитора для отчёта
   ''' </summary>
   ''' <remarks></remarks>
   Private _creditorTitleForReport As String

#End Region

#Region " Конструкторы "

   ''' <summary>
   ''' Конструктор по умолчанию
   ''' </summary>
   ''' <remarks></remarks>
   Public Sub New(managerCase As Guid, managerProcedure As Guid)
      ' Placeholder returned by CreateDefaultMessage when creditorAdress holds no text.
      _creditorTitleForReport = "Формулировка для отчёта"
      _managerCase = managerCase
      _managerProcedure = managerProcedure
   End Sub

#End Region

#Region " Открытые методы "

   ''' <summary>
   ''' Текст сообщения для запроса в ЭФРСБ
   ''' </summary>
   ''' <param name="requestType">Тип запроса</param>
   ''' <param name="creditorName">Название кредитора/органа</param>
   ''' <param name="creditorAdress">Адрес кредитора/органа</param>
   ''' <param name="spouseType">Тип связанного с процедурой объекта</param>
   ''' <param name="isFemale">Пол супруга (true - женский пол)</param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Public Function BuildRequestText(requestType As DBCommon.RequestTypeEnum,
                                    creditorName As String, creditorAdress As String,
                                    Optional spouseType As SpouseRelation = SpouseRelation.None,
                                    Optional isFemale As Boolean = False,
                                    Optional efrsbFormat As Boolean = False) As String
      ' creditorName must not be Nothing, because several branches call Trim on it. Apart from one
      ' case noted below, every branch returns a finished sentence.
      Select Case requestType
         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_ConclusionOfTreatyOfAssignmentOfRightOfClaim
            Return String.Format("Направлен запрос об имеющихся у должника исключительных правах на результаты " &
                       "интеллектуальной деятельности в {0}",
                       GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))

         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_ClosureAccount
            Return String.Format("Направлен запрос в {0} о наличии денежных средств на счете", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))

         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_RequestToHeadClearance
            Dim result As String

            ' Either id may match. The TrusteeManagement wording is checked first, so it wins if
            ' one id matches it and the other matches BankruptcyProcedure.
            If Me._managerCase = DBCommon.GetGuid(ManagerProcedureType.ObservationNew) OrElse
               Me._managerProcedure = DBCommon.GetGuid(ManagerProcedureType.ObservationNew) Then
               result = "Направлено уведомление органам управления должника об ограничениях и " &
                        "обязанностях должника в ходе наблюдения в соответствии " &
                        "со ст. 64 Федерального закона «О несостоятельности (банкротстве)» от 26.10.2002 г. " &
                        "№ 127-ФЗ, а также запрошены сведения об имеющемся имуществе должника."

            ElseIf Me._managerCase = DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedingsNew) OrElse
                  Me._managerProcedure = DBCommon.GetGuid(ManagerProcedureType.CompetitiveProceedingsNew) Then
               result = "Направлен запрос руководителю должника с требованием предоставить сведения об " &
                        "имеющемся имуществе должника и обеспечить передачу бухгалтерской и " &
                        "иной документации должника, печатей, штампов, материальных и " &
                        "иных ценностей конкурсному управляющему на основании абз. 2 п. 2 ст. 126 Федерального " &
                        "закона «О несостоятельности (банкротстве)» от 26.10.2002 г. № 127-ФЗ."
            Else
               ' When no listed procedure matches, the name is passed with Padezh.Nominative and appended
               ' after the fixed text.
               result = String.Format("Направлен запрос об имеющемся имуществе должника руководителю должника {0}",
                                      GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.Nominative))
            End If

            Return result

         Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Debtor ' Запрос должнику
            ' The longer demand, which names cards and securities, is used only when either id is
            ' ReorganizatonProcedure.
            If Me._managerCase = DBCommon.GetGuid(ManagerProcedureType.PropertyRealization) OrElse
               Me._managerProcedure = DBCommon.GetGuid(ManagerProcedureType.PropertyRealization) Then
               Return "Направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе " &
                      "должника и обеспечить передачу финансовому управляющему всех имеющихся банковских карт, " &
                      "ценных бумаг, товарно-материальных и иных ценностей."
            Else
               Return "Направлен запрос должнику с требованием предоставить сведения об имеющемся имуществе " &
                      "должника."
            End If

         Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Pawnshop 'Запрос в ломбард
            Return "Направлен запрос о заключенных договорах займа и договорах хранения вещей в отношении " & _
                   String.Format("должника в {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))

         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_RequestForPayments 'Запрос о пособиях по безработице
            Return "Направлен запрос о предоставлении сведений о выплате должнику пособия по безработице " & _
            String.Format("в {0}.", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))

         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_RequestForLeaseAgreement 'Договоры аренды
            ' Only Spouse and Former switch to the spouse sentence. Combined values get the plain
            ' lease wording.
            If spouseType = SpouseRelation.Former OrElse
               spouseType = SpouseRelation.Spouse Then
               'Запрос в {0}, поэтому меняется падеж
               Return Me.CreateRequestMessageForSpouse(creditorName, isFemale, spouseType)
            End If
            Return "Направлен запрос о заключенных в отношении должника договорах аренды имущества " & _
            String.Format("в {0}.", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))

         Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Employer 'Запрос работодателю
            Return "Направлен запрос о размере, порядке и сроках выплаты заработной платы должнику - " & _
            String.Format(" {0} (работодатель должника).", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.Dative))

         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_SendRequestToKDHZeniBumagi 'Ценные бумаги
            Return "Направлен запрос об оказанных должнику услугах по хранению сертификатов ценных бумаг " & _
                            String.Format("или учету и переходу прав на ценные бумаги в {0}.", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.Dative))

         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_RequestInSRCN 'Реестр акционеров
            Return String.Format("Направлен запрос о предоставлении выписки из реестра акционеров в {0}.",
                                 GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.Dative))

         Case DBCommon.RequestTypeEnum.Undefined
            Return CreateDefaultMessage(creditorName, creditorAdress, efrsbFormat)

         Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.PetitionToCourt 'Ходатайство в суд
            ' creditorAdress supplies the body of the sentence after "Направлено". Its first
            ' character is lowered, so it must be non-empty or Chars(0) throws.
            Dim sbResult = New Text.StringBuilder(creditorAdress)
            sbResult.Chars(0) = Char.ToLower(sbResult.Chars(0))

            Dim hFIO = New Склонятель().Проанализировать(creditorName)

            ' If the analysis returns Nothing, no branch returns and the function yields Nothing.
            If hFIO IsNot Nothing Then
               Dim isFIO As Boolean = hFIO.ЯвляетсяФИО
               Dim isMALE As Boolean = (hFIO.РодЧисло <> РодЧисло.Муж)

               ' A personal name is declined to the dative and follows the text directly. Any
               ' other name is kept as typed after "в".
               If isFIO Then
                  Dim fioResult As String = GetFIOToPadezh(creditorName, Padezh.Dative, isMALE)
                  Return $"Направлено {sbResult.ToString()} {fioResult}"
               Else
                  Return $"Направлено {sbResult.ToString()} в {creditorName}"
               End If
            End If


         Case OBVEVO.Domain.PacketRequest.RequestTypeEnum.Other
            ' The name is inserted as typed, without declension.
            Return $"Направлен запрос в {creditorName}"

         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_RequestToCredit _
         , DBCommon.RequestTypeEnum.MPU_CreditorClaim_RequestToTreasurySecurities _
         , DBCommon.RequestTypeEnum.MPU_CreditorClaim_RequestInSFS _
         , OBVEVO.Domain.PacketRequest.RequestTypeEnum.BKI _
         , OBVEVO.Domain.PacketRequest.RequestTypeEnum.NSIS _
         , OBVEVO.Domain.PacketRequest.RequestTypeEnum.UVM _
         , OBVEVO.Domain.PacketRequest.RequestTypeEnum.CKKI

            If spouseType = SpouseRelation.Former OrElse
               spouseType = SpouseRelation.Spouse Then
               'Запрос в {0}, поэтому меняется падеж
               Return CreateRequestMessageForSpouse(creditorName, isFemale, spouseType)
            End If

            ' A name that is empty or only spaces leaves the bare "Направлен запрос".
            Dim message As String = String.Format("Направлен запрос")
            If Not String.IsNullOrEmpty(creditorName.Trim()) Then

               ' Names in AutoInsurersUnionNames are compared whole after lowering and are kept
               ' undeclined. The list entries must therefore be lower case.
               If AutoInsurersUnionNames.Any(Function(name) name = creditorName.ToLower()) Then
                  message &= String.Format(" в {0}", creditorName)
               Else
                  message &= String.Format(" в {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))
               End If

            End If
            Return message

         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_SendRequestToShelesgeologia
            ' Any relation other than None inserts the genitive spouse wording before "должника",
            ' with its own trailing space so None leaves no double space. Example: Former with
            ' isFemale gives "об имеющемся имуществе бывшей супруги должника".
            Dim message As String = String.Format("Направлен запрос об имеющемся имуществе {0}должника", If(spouseType = SpouseRelation.None, String.Empty, CreateRequestMessageForSpouseType(isFemale, spouseType) & " "))
            If Not String.IsNullOrEmpty(creditorName.Trim()) Then
               message &= String.Format(" в {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))
            End If
            Return message
         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_Notifcation_RR
            Dim message As String = String.Format("Направлено уведомление об имеющемся имуществе {0}должника", If(spouseType = SpouseRelation.None, String.Empty, CreateRequestMessageForSpouseType(isFemale, spouseType) & " "))
            If Not String.IsNullOrEmpty(creditorName.Trim()) Then
               message &= String.Format(" в {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))
            End If
            Return message
         Case DBCommon.RequestTypeEnum.SendRequestInReestr
            If spouseType = SpouseRelation.None Then
               Dim message As String = "Направлен запрос об имеющемся имуществе должника"
               If Not String.IsNullOrEmpty(creditorName.Trim()) Then
                  message &= String.Format(" в {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))
               End If
               Return message
            Else
               Dim message As String = "Направлен запрос"

               ' With a spouse relation, a blank line stands in for a missing name so the sentence
               ' still reads. Without a relation, the name part is simply dropped.
               If String.IsNullOrEmpty(creditorName.Trim()) Then
                  message &= " в ______________"
               Else
                  message &= String.Format(" в {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))
               End If

               ' Example: Spouse, not female, ends "... по супругу должника". Former, female, ends
               ' "... по бывшей супруге должника".
               message &= String.Format(" по {0} должника", CreateRequestMessageForSpouseType2(isFemale, spouseType))
               Return message
            End If

         Case DBCommon.RequestTypeEnum.MPU_CreditorClaim_ObjectionsToClaimOfCreditor 'Возражения
            Dim crName = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.Dative)
            ' The declined name opens the sentence in the dative, and the verb is plural to agree
            ' with "возражения".
            Return $"{crName} направлены " &
                              "возражения на заявление о включении в реестр требований кредиторов "

         Case Else

            ' The same spouse rerouting as the other request branches, applied before the generic
            ' property wording.
            If spouseType = SpouseRelation.Former OrElse
               spouseType = SpouseRelation.Spouse Then
               'Запрос в {0}, поэтому меняется падеж
               Return CreateRequestMessageForSpouse(creditorName, isFemale, spouseType)
            End If

            Dim message As String = String.Format("Направлен запрос об имеющемся имуществе должника")
            If Not String.IsNullOrEmpty(creditorName.Trim()) Then
               message &= String.Format(" в {0}", GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition))
            End If
            Return message

      End Select

   End Function

#End Region



#Region " Закрытые методы "
   ''' <summary>
   ''' Builds a sentence from the free text in creditorAdress. Empty or Nothing text returns the
   ''' placeholder set in the constructor. Text containing " рса" (with the leading space) returns a
   ''' fixed sentence.
   ''' </summary>
   Private Function CreateDefaultMessage(creditorName As String, creditorAdress As String, Optional efrsbFormat As Boolean = False) As String
      If String.IsNullOrEmpty(creditorAdress) Then
         Return Me._creditorTitleForReport
      ElseIf creditorAdress.ToLower().Contains(" рса") Then
         Return "Направлен запрос в Российский Союз Автостраховщиков"
      Else
         Dim _creditorAdress = creditorAdress.Trim()
         ' The participle agrees with the document noun: "заявка" gives "направлена", text with
         ' "запрос" or "отчет" keeps "направлен", and anything else gives "направлено". "заявка"
         ' is checked first, so "заявка на запрос" still gets "направлена".
         Dim prefix As String = "направлен"

         If _creditorAdress.ToLower().Contains("заявка") Then
            prefix = String.Concat(prefix, "а")
         ElseIf Not _creditorAdress.ToLower().Contains("запрос") AndAlso
               Not _creditorAdress.ToLower().Contains("отчет") Then
            prefix = String.Concat(prefix, "о")
         End If

         ' Only the first character is lowered so the text can follow the verb mid-sentence. A
         ' one-character text is left as is.
         If _creditorAdress.Length > 1 Then
            _creditorAdress = _creditorAdress.Substring(0, 1).ToLower() + _creditorAdress.Substring(1, _creditorAdress.Length - 1)
         End If

         Dim name1 = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.Nominative)
         Dim name3 = GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.Dative)

         ' This check uses the untrimmed text. For dismissal wording the verb comes first, and
         ' every occurrence of the nominative name inside the text is replaced with its dative
         ' form.
         If creditorAdress.ToLower().Contains(" об увольнении") Then
            Return String.Format("{0} {1}", prefix, _creditorAdress).Replace(name1, name3)
         Else
            ' efrsbFormat and the general case give the same order: dative name, then verb, then
            ' text.
            If efrsbFormat Then
               Return String.Format("{0} {1} {2}", name3, prefix, _creditorAdress)
            Else
               ' The phrase is removed only in the two spellings shown and re-added in the dative.
               ' Here the verb comes last: "Индивидуальному предпринимателю <name> <text>
               ' направлен".
               If creditorName.ToLower().Contains("индивидуальный предприниматель") Then
                  Dim temp As String = creditorName.Replace("индивидуальный предприниматель", "").Replace("Индивидуальный предприниматель", "")
                  Dim result As String = "Индивидуальному предпринимателю"
                  Return String.Format("{0} {1} {2} {3}", result, GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(temp, Padezh.Dative), _creditorAdress, prefix)
               End If
               Return String.Format("{0} {1} {2}", name3, prefix, _creditorAdress)
            End If
         End If

      End If

   End Function

   ''' <summary>
   ''' Создание отчета по запросу связанного с процедурой объекта
   ''' </summary>
   ''' <param name="creditorName"></param>
   ''' <param name="isFemale"></param>
   ''' <param name="spouseType"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Private Function CreateRequestMessageForSpouse(ByVal creditorName As String, ByVal isFemale As Boolean, ByVal spouseType As SpouseRelation) As String

      ' Example: Spouse, not female, gives "Направлен запрос в <name> об имеющемся имуществе
      ' супруга должника с целью выявления имущества должника, находящегося в совместной
      ' собственности с супругом".
      Return "Направлен запрос в " & GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(creditorName, Padezh.PrepositionalNoPreposition) &
             String.Format(" об имеющемся имуществе {0} должника с целью выявления имущества должника, ",
                           CreateRequestMessageForSpouseType(isFemale, spouseType)) &
             String.Format("находящегося в совместной собственности с {0}",
                           CreateRequestMessageForSpouseTypeMOM(isFemale, spouseType))
   End Function

   ''' <summary>
   ''' Создание отчета по запросу связанного с процедурой объекта
   ''' </summary>
   ''' <param name="isFemale"></param>
   ''' <param name="spouseType"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Private Shared Function CreateRequestMessageForSpouseType(ByVal isFemale As Boolean, ByVal spouseType As SpouseRelation) As String
      ' Genitive form, used in "имуществе ... должника". Only Former adds "бывшей" or "бывшего".
      Dim result As String

      If isFemale Then
         result = String.Format("{0}{1}",
                                If(spouseType = SpouseRelation.Former, "бывшей ", String.Empty),
                                "супруги")
      Else
         result = String.Format("{0}{1}",
                                If(spouseType = SpouseRelation.Former, "бывшего ", String.Empty),
                                "супруга")
      End If

      Return result

   End Function
   ''' <summary>
   ''' Создание отчета по запросу связанного с процедурой объекта
   ''' </summary>
   ''' <param name="isFemale"></param>
   ''' <param name="spouseType"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Private Shared Function CreateRequestMessageForSpouseType2(ByVal isFemale As Boolean, ByVal spouseType As SpouseRelation) As String
      ' Dative form, used after "по". Only Former adds "бывшей" or "бывшему".
      Dim result As String

      If isFemale Then
         result = String.Format("{0}{1}",
                                If(spouseType = SpouseRelation.Former, "бывшей ", String.Empty),
                                "супруге")
      Else
         result = String.Format("{0}{1}",
                                If(spouseType = SpouseRelation.Former, "бывшему ", String.Empty),
                                "супругу")
      End If

      Return result


   End Function
   ''' <summary>
   ''' Создание отчета по запросу связанного с процедурой объекта
   ''' </summary>
   ''' <param name="isFemale"></param>
   ''' <param name="spouseType"></param>
   ''' <returns></returns>
   ''' <remarks></remarks>
   Private Function CreateRequestMessageForSpouseTypeMOM(ByVal isFemale As Boolean, ByVal spouseType As SpouseRelation) As String
      ' Instrumental form, used after "с". Only Former adds "бывшей" or "бывшим".
      Dim result As String

      If isFemale Then
         result = String.Format("{0}{1}",
                                If(spouseType = SpouseRelation.Former, "бывшей ", String.Empty),
                                "супругой")
      Else
         result = String.Format("{0}{1}",
                                If(spouseType = SpouseRelation.Former, "бывшим ", String.Empty),
                                "супругом")
      End If

      Return result
   End Function

#End Region

End Class
End Namespace
