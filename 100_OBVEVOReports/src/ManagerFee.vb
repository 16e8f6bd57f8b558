Imports System.Xml
Imports OBVEVO.Data

''' <summary>
''' Класс расчета вознаграждения финансового управляющего.
''' </summary>
Public Class ManagerFee
    ''' <summary>
    ''' Created on first access to Instance. The class holds no per-call state, so all callers
    ''' share the one object.
    ''' </summary>
    Private Shared _instance As ManagerFee = Nothing

#Region "Методы"

    ''' <summary>
    ''' Базовое вознаграждение (в рублях)
    ''' </summary>
    Private Const A_base As Double = 10000.0

#Region "Размер вознаграждения"

    ''' <summary>
    ''' Начальный множитель
    ''' </summary>
    Private Const k0_1 As Double = 0.0001
    ''' <summary>
    ''' Множитель
    ''' </summary>
    Private Const k0_2 As Double = 0.000065
    ''' <summary>
    ''' Множитель
    ''' </summary>
    Private Const k0_3 As Double = 0.00003
    ''' <summary>
    ''' кредиторская задолженность (не БР) (в рублях) пороговое значение
    ''' </summary>
    Private Const K_cред_1 As Double = 300000000.0
    ''' <summary>
    ''' кредиторская задолженность (не БР) (в рублях) пороговое значение
    ''' </summary>
    Private Const K_cред_2 As Double = 1000000000.0

    ''' <summary>
    ''' Сумма (в рублях)
    ''' </summary>
    Private Const SumAA_1 As Double = 30000.0
    ''' <summary>
    ''' Сумма (в рублях)
    ''' </summary>
    Private Const SumAA_2 As Double = 75000.0

#End Region

#Region "Коэффициент количества работников должника"

    ''' <summary>
    ''' Коэфф. количества работников должника.
    ''' Базовое значение (количество работников от 0 - 200 человек)
    '''  </summary>
    Private Const k_ем0 As Double = 1

    ''' <summary>
    ''' Коэфф. количества работников должника.
    ''' Пороговое значение (количество работников от 201 - 1500 человек)
    '''  </summary>
    Private Const k_ем1 As Double = 1.2

    ''' <summary>
    ''' Коэфф. количества работников должника.
    ''' Пороговое значение (количество работников от 1501 - 10000 человек)
    '''  </summary>
    Private Const k_ем2 As Double = 1.4

    ''' <summary>
    ''' Коэфф. количества работников должника.
    ''' Пороговое значение (количество работников > 10000 человек)
    '''  </summary>
    Private Const k_ем3 As Double = 1.6

    ''' <summary>
    ''' Количество работников должника. Пороговое значение
    ''' </summary>
    Private Const EmpCount_1 As Integer = 200

    ''' <summary>
    ''' Количество работников должника. Пороговое значение
    ''' </summary>
    Private Const EmpCount_2 As Integer = 1500

    ''' <summary>
    ''' Количество работников должника. Пороговое значение
    ''' </summary>
    Private Const EmpCount_3 As Integer = 10000

#End Region

#Region "Коэффициент территории осуществления деятельности должника"

    ''' <summary>
    '''  Коэфф. территории осуществления деятельности должника. Базовое значение
    '''  </summary>
    Private Const k_ter0 As Double = 1

    ''' <summary>
    ''' Коэфф. территории осуществления деятельности должника. Оранжевый
    ''' </summary>
    Private Const k_ter1 As Double = 1.1

    ''' <summary>
    ''' Коэфф. территории осуществления деятельности должника. Красный (поименованный в законе о финансовой организации, за исключением АСВ)
    ''' </summary>
    Private Const k_ter2 As Double = 1.2

    ''' <summary>
    ''' Коэфф. территории осуществления деятельности должника. Красный (иной - нерезиденты, офшоры)
    ''' </summary>
    Private Const k_ter3 As Double = 1.25

    ''' <summary>
    ''' Коэфф. территории осуществления деятельности должника. Серый (не проверяли, не осуществляли деятельности)
    ''' </summary>
    Private Const k_ter4 As Double = 1

#End Region

    ''' <summary>
    '''  Коэфф. количества работников должника.
    ''' </summary>
    Private Function k_emp(ByVal _EmployerCount As Int32) As Double
        ' The bounds are inclusive: 200 gives 1, 201 and 1500 give 1.2, 10000 gives 1.4, and
        ' 10001 gives 1.6. Zero or negative counts give 1.
        If _EmployerCount <= EmpCount_1 Then
            Return k_ем0
        ElseIf _EmployerCount <= EmpCount_2 Then
            Return k_ем1
        ElseIf _EmployerCount <= EmpCount_3 Then
            Return k_ем2
        Else
            Return k_ем3
        End If
    End Function

#End Region

#Region "Singleton"

    ''' <summary>
    ''' Создать и вернуть единственный класса расчета вознаграждения финансового управляющего.
    ''' </summary>
    Public Shared ReadOnly Property Instance() As ManagerFee
        Get
            If _instance Is Nothing Then
                _instance = New ManagerFee
            End If
            Return _instance
        End Get
    End Property

#End Region

#Region "Expose"

    Public Class Input
        Public _BalancePrice As Double
        Public _EmployerCount As Int32
        Public _TerritoryFactor As Double
        ''' <summary>
        ''' TerritoryFactor is used directly as K_ter, while SecurityLevel is mapped to K_sec by
        ''' k_sec.
        ''' </summary>
        Public _SecurityLevel As OBVEVO.Data.DBCommon.SecurityLevels

        Public Sub New(ByVal balanceprice As Double, ByVal employercount As Int32, ByVal territoryfactor As Double, ByVal securitylevel As DBCommon.SecurityLevels)
            _BalancePrice = balanceprice
            _EmployerCount = employercount
            _TerritoryFactor = territoryfactor
            _SecurityLevel = securitylevel
        End Sub
    End Class

    Public Class Output
        Public A As Double = 0
        Public A_formula As String
        ''' <summary>
        ''' These defaults are overwritten by GetCalculationResult on every CalculateFee call.
        ''' </summary>
        Public K_emp As Double = 1
        Public K_ter As Double = 1
        Public K_sec As Double = 1
        Public Fee As Double = 0
    End Class

    Public Function CalculateFee(ByVal params As Input) As Output
        Dim result As Output = GetCalculationResult(params)
        ' Fee = (10000 + A) * K_emp * K_ter * K_sec, before rounding.
        result.Fee = (A_base + result.A) * result.K_emp * result.K_ter * result.K_sec
        ' This rounds to whole hundreds, and Math.Round by default rounds half to even. So
        ' 12350 gives 12400, but 12250 gives 12200.
        result.Fee = Math.Round(result.Fee / 100, 0) * 100
        Return result
    End Function

    Public Function GetManagerFeeFormulaXml(ByVal params As Input) As String
        Dim output As Output = CalculateFee(params)

        Dim xmlDoc As New XmlDocument
        Dim root As XmlNode = xmlDoc.AppendChild(xmlDoc.CreateElement("FeeFormula"))

        ' ToString uses the current culture for the decimal separator. Result holds the same
        ' rounded fee that CalculateFee returns.
        root.AppendChild(xmlDoc.CreateElement("BaseFee")).AppendChild( _
                        xmlDoc.CreateCDataSection(A_base.ToString))

        root.AppendChild(xmlDoc.CreateElement("A")).AppendChild( _
                         xmlDoc.CreateCDataSection(output.A.ToString))
        root.AppendChild(xmlDoc.CreateElement("A_formula")).AppendChild( _
                         xmlDoc.CreateCDataSection(output.A_formula))
        root.AppendChild(xmlDoc.CreateElement("K_emp")).AppendChild( _
                         xmlDoc.CreateCDataSection(output.K_emp.ToString))
        root.AppendChild(xmlDoc.CreateElement("K_ter")).AppendChild( _
                         xmlDoc.CreateCDataSection(output.K_ter.ToString))
        root.AppendChild(xmlDoc.CreateElement("K_sec")).AppendChild( _
                         xmlDoc.CreateCDataSection(output.K_sec.ToString))

        root.AppendChild(xmlDoc.CreateElement("Result")).AppendChild( _
                         xmlDoc.CreateCDataSection(output.Fee.ToString))

        Return xmlDoc.OuterXml
    End Function

#End Region

#Region "Private "

    Private Function GetCalculationResult(ByVal params As Input) As Output
        Dim result As Output = New Output
        A(params._BalancePrice, result)
        result.K_emp = k_emp(params._EmployerCount)
        result.K_ter = k_ter(params._TerritoryFactor)
        result.K_sec = k_sec(params._SecurityLevel)
        Return result
    End Function

    Private Sub A(ByVal _BalancePrice As Double, ByVal output As Output)
        'Рассчитать сумму А и формулу расчета

        'если сумма долга до 300 млн. руб
        If _BalancePrice <= K_cред_1 Then
            ' The tier bounds are inclusive, so exactly 300 million still uses this tier: 200
            ' million gives 20000. The formula text uses the current culture's decimal
            ' separator.
            output.A_formula = k0_1.ToString("F6") & " * " & _BalancePrice.ToString("F2")
            output.A = k0_1 * _BalancePrice
            Exit Sub
        End If

        'если сумма долга до 1 млрд. руб
        If _BalancePrice <= K_cред_2 Then
            output.A_formula = SumAA_1.ToString("F2") & " + " & k0_2.ToString("F6") & " * (" & _BalancePrice.ToString("F2") & " - " & K_cред_1.ToString("F2") & ")"
            ' Example: 500 million gives 30000 + 0.000065 * 200 million = 43000.
            output.A = SumAA_1 + k0_2 * (_BalancePrice - K_cред_1)
            Exit Sub
        End If

        'если сумма долга свыше 1 млрд. руб
        output.A_formula = SumAA_2.ToString("F2") & " + " & k0_3.ToString("F6") & " * (" & _BalancePrice.ToString("F2") & " - " & K_cред_2.ToString("F2") & ")"
        ' Example: 2 billion gives 75000 + 0.00003 * 1 billion = 105000.
        output.A = SumAA_2 + k0_3 * (_BalancePrice - K_cред_2)

    End Sub

    Private Function k_ter(ByVal TerritoryFactor As Double) As Double
        ' The coefficient passes through unchanged, with no range check.
        Return TerritoryFactor
    End Function

    Private Function k_sec(ByVal SecurityLevel As DBCommon.SecurityLevels) As Double
        Select Case SecurityLevel
            Case DBCommon.SecurityLevels.Red
                Return 1.25
            Case DBCommon.SecurityLevels.Orange
                Return 1.1
            Case DBCommon.SecurityLevels.Green
                Return 1.2
            Case DBCommon.SecurityLevels.Grey
                Return 1
            ' Any other level returns 0, which makes Fee 0.
            Case Else
                Return 0
        End Select
    End Function

#End Region


End Class
