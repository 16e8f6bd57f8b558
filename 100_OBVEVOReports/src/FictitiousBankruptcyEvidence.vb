' Builds a Russian narrative passage on whether a fictitious-bankruptcy check is needed, using one
' manager-procedure row plus a judge name and the debtor's name already in the genitive case. The
' constructor keeps the row, and GetFictitiousBankruptcyEvidence reads its start foundation, start
' date, case number and declarant name to pick and fill the wording. The result is plain text with
' Environment.NewLine breaks and literal beginitalic/enditalic markers embedded in it.
Imports System.Text
Imports OBVEVO.Domain
Imports OBVEVO.Common
Imports OBVEVO.Data

Public Class FictitiousBankruptcyEvidence
    Private Property _manProcRow As ManagerProcedureDS.ManagerProcedureRow

    ''' <summary>
    ''' The row is stored in an instance property, one per object.
    ''' </summary>
    Public Sub New(ByVal manProcRow As ManagerProcedureDS.ManagerProcedureRow)
        _manProcRow = manProcRow
    End Sub

    ''' <summary>
    ''' debtorFioGenitive is inserted verbatim wherever the debtor is named, so the caller must pass
    ''' the genitive form. judgeName is declined to the dative only for the opening phrase and is
    ''' inserted unchanged in the later "filed with" sentences.
    ''' </summary>
    Public Function GetFictitiousBankruptcyEvidence(ByVal judgeName As String, ByVal debtorFioGenitive As String) As String
        Dim retval As New StringBuilder()
        Dim catedJudgeName = Global.GARTARO.NameDeclension.Core.DeclensionUtils.GetTextToPadezh(judgeName, OBVEVO.Domain.Declension.Padezh.Dative)

        ' A nonzero beginFoundation selects "Определением" and zero selects "Решением". IIf
        ' evaluates both arguments, which costs nothing here because both are constants.
        retval.AppendFormat("В соответствии с {0} {1} ", IIf(_manProcRow.beginFoundation <> 0, "Определением", "Решением"), catedJudgeName)
        ' The start date is formatted through Util.GetDate with the RU format, and verdict_id is
        ' printed as the case number.
        retval.AppendFormat("от {0} по делу № {1} дело о несостоятельности (банкротстве) ", Util.GetDate(_manProcRow.procedure_start, Util.DateFormat.RU), _manProcRow.verdict_id)
        retval.AppendFormat("в отношении {0} возбуждено по заявлению ", debtorFioGenitive)
        ' A null or empty declarant_name makes the sentence end with the debtor as the applicant
        ' and produces the long template that calls for the check. OrElse makes the null test run
        ' before declarant_name is read.
        If _manProcRow.Isdeclarant_nameNull() OrElse String.IsNullOrEmpty(_manProcRow.declarant_name) Then
            retval.Append("должника.")
            retval.Append(System.Environment.NewLine)
            retval.Append("Следовательно, в соответствии с пунктом 11 Временных правил следует ")
            retval.AppendFormat("провести проверку наличия признаков фиктивного банкротства {0}.", debtorFioGenitive)
            retval.Append(System.Environment.NewLine)
            retval.Append("В соответствии с пунктом 12 Временных правил для установления наличия (отсутствия) признаков ")
            retval.Append("фиктивного банкротства проводится анализ значений и динамики коэффициентов, характеризующих ")
            retval.Append("платежеспособность должника, рассчитанных за исследуемый период в соответствии с Правилами ")
            retval.Append("проведения арбитражными управляющими финансового анализа, утвержденными постановлением ")
            retval.Append("Правительства Российской Федерации от 25 июня 2003 г. № 367.")
            retval.Append(System.Environment.NewLine)
            retval.Append("Ввиду отсутствия данных для анализа и сравнения (должник является физическим лицом) проведение ")
            retval.Append("анализа коэффициентов, характеризующих платежеспособность должника, не представляется возможным.")
            retval.Append(System.Environment.NewLine)
            retval.Append("Для определения признаков фиктивного банкротства необходимо проанализировать наличие у должника ")
            retval.Append("возможности удовлетворить в полном объеме требования кредиторов по денежным обязательствам и (или) ")
            retval.Append("об уплате обязательных платежей, а также проанализировать причины ухудшения финансового состояния должника.")
            retval.Append(System.Environment.NewLine)
            ' Both opposing conclusions that follow are always emitted, each introduced by an
            ' italic-marked prompt. The choice between them, and the underscored blank for the
            ' causes, is left to whoever edits the output.
            retval.Append("beginitalic Далее либо:enditalic")
            retval.Append(System.Environment.NewLine)
            retval.AppendFormat("На основе проведенного анализа финансового состояния {0} можно ", debtorFioGenitive)
            retval.AppendFormat("сделать вывод о том, что у должника на дату подачи в {0} заявления ", judgeName)
            retval.Append("о признании его несостоятельным (банкротом), отсутствовала возможность в полном объеме удовлетворить ")
            retval.Append("требования кредиторов по денежным обязательствам и (или) об уплате обязательных платежей без ")
            retval.Append("существенного осложнения или прекращения хозяйственной деятельности.")
            retval.Append(System.Environment.NewLine)
            retval.Append("Ухудшение финансового состояния должника произошло по причине ")
            retval.Append("_____________________________________ beginitalic (Указать причины ухудшения финансового положения)enditalic.")
            retval.Append(System.Environment.NewLine)
            retval.Append("Таким образом, в соответствии с пунктом 13 Временных правил следует сделать вывод об ")
            retval.AppendFormat("отсутствии признаков фиктивного банкротства {0}.", debtorFioGenitive)
            retval.Append(System.Environment.NewLine)
            retval.Append("beginitalic Либо:enditalic")
            retval.Append(System.Environment.NewLine)
            retval.AppendFormat("На основе проведенного анализа финансового состояния {0} можно ", debtorFioGenitive)
            retval.AppendFormat("сделать вывод о том, что у должника на дату подачи в {0} заявления ", judgeName)
            retval.Append("о признании его несостоятельным (банкротом), была возможность в полном объеме удовлетворить ")
            retval.Append("требования кредиторов по денежным обязательствам и (или) об уплате обязательных платежей без ")
            retval.Append("существенного осложнения или прекращения хозяйственной деятельности.")
            retval.Append(System.Environment.NewLine)
            retval.Append("Таким образом, в соответствии с пунктом 13 Временных правил следует сделать вывод о наличии ")
            retval.AppendFormat("признаков фиктивного банкротства {0}.", debtorFioGenitive)

        Else
            ' Any non-empty declarant name is treated as an application by a creditor. The text
            ' then only states that there are no grounds for the check, and none of the analysis
            ' wording is produced.
            retval.Append("кредитора.")
            retval.Append(System.Environment.NewLine)
            retval.Append("Таким образом, в соответствии с пунктом 11 Временных правил, основания для ")
            retval.Append("проведения проверки наличия признаков фиктивного банкротства отсутствуют.")
        End If

        ' Neither branch appends a trailing newline, so the caller controls what follows the
        ' passage.
        Return retval.ToString()
    End Function
End Class
