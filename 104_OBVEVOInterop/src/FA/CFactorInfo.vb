Namespace OBVEVO.Interop.FA
	''' <summary>
	''' Содержит информацию о статье баланса<para/>
	''' Храни в себе коды всех статей бухгалтерского баланса.<para/>
	''' 4 основных кода : 1100, 1200, 1300, 1500. Они же добавлены в коллекции статей баланса<para/>
	''' </summary>
	''' <remarks></remarks>
	Public Class CFactorInfo
		''' <summary>
		''' Получить словарь информации о статьях баланса
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Shared ReadOnly Property BalanceValues As Dictionary(Of FCode, CFactorInfo)
			Get
				' Built on the first read. The same dictionary object is then returned to every
				' caller, so a change made by one caller is seen by all.
				If s_BalanceValues Is Nothing Then
					InitBalanceValues()
				End If
				Return s_BalanceValues
			End Get
		End Property
		Private Shared s_BalanceValues As Dictionary(Of FCode, CFactorInfo)
		''' <summary>
		''' Словарь кодов и их цифрового значения
		''' </summary>
		''' <remarks>Заполняется при первом обращении к свойству</remarks>
		''' <returns></returns>
		Public Shared ReadOnly Property ResultValues As Dictionary(Of FCode, CFactorInfo)
			Get
				' Built on the first read and then shared, in the same way as BalanceValues.
				If s_ResultValues Is Nothing Then
					InitResultValues()
				End If
				Return s_ResultValues
			End Get
		End Property
		Private Shared s_ResultValues As Dictionary(Of FCode, CFactorInfo)

		''' <summary>
		''' Код показателя 
		''' </summary>
		''' <returns></returns>
		Public Property Code As FCode

		''' <summary>
		''' Rows built without a parent keep FCode's default (zero) value here. These are 1600,
		''' 1700, 2421, 2500, 2900 and 2910.
		''' </summary>
		Public Property ParentCode As FCode
		''' <summary>
		''' Наименование показателя 
		''' </summary>
		''' <returns></returns>
		Public Property Name As String

		''' <summary>
		''' Второй уровень (Раздел отчета )
		''' </summary>
		''' <returns></returns>
		''' <remarks></remarks>
		Public Property SecondLevel As FHierarchy
		''' <summary>
		''' Третий уровень (Группа )
		''' </summary>
		''' <returns></returns>
		Public Property ThirdLevel As FHierarchy


		Public Sub New(code As FCode, name As String, secondL As FHierarchy, thirdL As FHierarchy)
			Me.Code = code
			Me.Name = name
			Me.SecondLevel = secondL
			Me.ThirdLevel = thirdL
		End Sub
		''' <summary>
		''' Used for every row that names a parent total. The four-argument constructor leaves
		''' ParentCode at its default.
		''' </summary>
		Public Sub New(code As FCode, name As String, secondL As FHierarchy, thirdL As FHierarchy, parentCode As FCode)
			Me.New(code, name, secondL, thirdL)
			Me.ParentCode = parentCode
		End Sub
#Region "  BalanceData  "
		''' <summary>
		''' Создать экземпляр CFactorInfo<para/>
		''' Вспомогательный статический метод, в дальнейшем будет удален 
		''' </summary>
		''' <param name="code"></param>
		''' <param name="name"></param>
		''' <param name="parentCode"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function sb_CreateNewFactorInfo(code As FCode, name As String, Optional parentCode As FCode = FCode.BalanceLine1100) As CFactorInfo
			Return New CFactorInfo(code, name, FHierarchy.Asset, FHierarchy.aSectionI, parentCode)
		End Function
		''' <summary>
		''' Создать экземпляр CFactorInfo<para/>
		''' Вспомогательный статический метод, в дальнейшем будет удален 
		''' </summary>
		''' <param name="code"></param>
		''' <param name="name"></param>
		''' <param name="parentCode"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function sb_CreateNewFactorInfoA(code As FCode, name As String, Optional parentCode As FCode = FCode.BalanceLine1200) As CFactorInfo
			' Section II asset rows take 1200 as their parent by default. The 1200 total passes
			' 1600.
			Return New CFactorInfo(code, name, FHierarchy.Asset, FHierarchy.aSectionII, parentCode)
		End Function
		''' <summary>
		''' Создать экземпляр CFactorInfo<para/>
		''' Вспомогательный статический метод, в дальнейшем будет удален 
		''' </summary>
		''' <param name="code"></param>
		''' <param name="name"></param>
		''' <param name="parentCode"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function sb_CreateNewFactorInfoC3(code As FCode, name As String, Optional parentCode As FCode = FCode.BalanceLine1300) As CFactorInfo
			' Section III rows take 1300 as their parent by default. The 1300 total passes 1700.
			Return New CFactorInfo(code, name, FHierarchy.Pass, FHierarchy.pSectionI, parentCode)
		End Function
		''' <summary>
		''' Создать экземпляр CFactorInfo<para/>
		''' Вспомогательный статический метод, в дальнейшем будет удален 
		''' </summary>
		''' <param name="code"></param>
		''' <param name="name"></param>
		''' <param name="parentCode"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function sb_CreateNewFactorInfoC4(code As FCode, name As String, Optional parentCode As FCode = FCode.BalanceLine1400) As CFactorInfo
			' Section IV rows take 1400 as their parent by default. The 1400 total passes 1700.
			Return New CFactorInfo(code, name, FHierarchy.Pass, FHierarchy.pSectionII, parentCode)
		End Function
		''' <summary>
		''' Создать экземпляр CFactorInfo<para/>
		''' Вспомогательный статический метод, в дальнейшем будет удален 
		''' </summary>
		''' <param name="code"></param>
		''' <param name="name"></param>
		''' <param name="parentCode"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function sb_CreateNewFactorInfoC5(code As FCode, name As String, Optional parentCode As FCode = FCode.BalanceLine1500) As CFactorInfo
			' Section V rows take 1500 as their parent by default. The 1500 total passes 1700.
			Return New CFactorInfo(code, name, FHierarchy.Pass, FHierarchy.pSectionIII, parentCode)
		End Function
		''' <summary>
		''' Each code is added once, and Dictionary.Add throws on a duplicate key. The field is set
		''' before filling starts, so if an Add threw, later reads would get only the entries added
		''' before it.
		''' </summary>
		Private Shared Sub InitBalanceValues()

			s_BalanceValues = New Dictionary(Of FCode, CFactorInfo)
			Dim info As CFactorInfo
			'Раздел I
			info = sb_CreateNewFactorInfo(FCode.BalanceLine1110, "Нематериальные активы")
			s_BalanceValues.Add(FCode.BalanceLine1110, info)
			info = sb_CreateNewFactorInfo(FCode.BalanceLine1120, "Результаты исследований и разработок")
			s_BalanceValues.Add(FCode.BalanceLine1120, info)
			info = sb_CreateNewFactorInfo(FCode.BalanceLine1130, "Нематериальные поисковые активы")
			s_BalanceValues.Add(FCode.BalanceLine1130, info)
			info = sb_CreateNewFactorInfo(FCode.BalanceLine1140, "Материальные поисковые активы")
			s_BalanceValues.Add(FCode.BalanceLine1140, info)
			info = sb_CreateNewFactorInfo(FCode.BalanceLine1150, "Основные средства")
			s_BalanceValues.Add(FCode.BalanceLine1150, info)
			info = sb_CreateNewFactorInfo(FCode.BalanceLine1160, "Доходные вложения в материальные ценности")
			s_BalanceValues.Add(FCode.BalanceLine1160, info)
			info = sb_CreateNewFactorInfo(FCode.BalanceLine1170, "Финансовые вложения")
			s_BalanceValues.Add(FCode.BalanceLine1170, info)
			info = sb_CreateNewFactorInfo(FCode.BalanceLine1180, "Отложенные налоговые активы")
			s_BalanceValues.Add(FCode.BalanceLine1180, info)
			info = sb_CreateNewFactorInfo(FCode.BalanceLine1190, "Прочие внеоборотные активы")
			s_BalanceValues.Add(FCode.BalanceLine1190, info)
			' Section totals point one level up. For example, 1110 has parent 1100, and 1100 has
			' parent 1600.
			info = sb_CreateNewFactorInfo(FCode.BalanceLine1100, "Итого по разделу I", FCode.BalanceLine1600)
			s_BalanceValues.Add(FCode.BalanceLine1100, info)

			info = sb_CreateNewFactorInfoA(FCode.BalanceLine1210, "Запасы")
			s_BalanceValues.Add(FCode.BalanceLine1210, info)
			info = sb_CreateNewFactorInfoA(FCode.BalanceLine1220, "Налог на добавленную стоимость по приобретенным ценностям")
			s_BalanceValues.Add(FCode.BalanceLine1220, info)
			info = sb_CreateNewFactorInfoA(FCode.BalanceLine1230, "Дебиторская задолженность")
			s_BalanceValues.Add(FCode.BalanceLine1230, info)
			info = sb_CreateNewFactorInfoA(FCode.BalanceLine1240, "Финансовые вложения (за исключением денежных эквивалентов)")
			s_BalanceValues.Add(FCode.BalanceLine1240, info)
			info = sb_CreateNewFactorInfoA(FCode.BalanceLine1250, "Денежные средства и денежные эквиваленты")
			s_BalanceValues.Add(FCode.BalanceLine1250, info)
			info = sb_CreateNewFactorInfoA(FCode.BalanceLine1260, "Прочие оборотные активы")
			s_BalanceValues.Add(FCode.BalanceLine1260, info)
			info = sb_CreateNewFactorInfoA(FCode.BalanceLine1200, "Итого по разделу II", FCode.BalanceLine1600)
			s_BalanceValues.Add(FCode.BalanceLine1200, info)

			' The asset balance 1600 is the top of its chain and gets no parent. Its third level
			' is balanceAI.
			info = New CFactorInfo(FCode.BalanceLine1600, "БАЛАНС", FHierarchy.Asset, FHierarchy.balanceAI)
			s_BalanceValues.Add(FCode.BalanceLine1600, info)

			info = sb_CreateNewFactorInfoC3(FCode.BalanceLine1310, "Уставный капитал (складочный капитал, уставный фонд, вклады товарищей)")
			s_BalanceValues.Add(FCode.BalanceLine1310, info)
			info = sb_CreateNewFactorInfoC3(FCode.BalanceLine1320, "Собственные акции, выкупленные у акционеров")
			s_BalanceValues.Add(FCode.BalanceLine1320, info)
			info = sb_CreateNewFactorInfoC3(FCode.BalanceLine1340, "Переоценка внеоборотных активов")
			s_BalanceValues.Add(FCode.BalanceLine1340, info)
			info = sb_CreateNewFactorInfoC3(FCode.BalanceLine1350, "Добавочный капитал (без переоценки)")
			s_BalanceValues.Add(FCode.BalanceLine1350, info)
			info = sb_CreateNewFactorInfoC3(FCode.BalanceLine1360, "Резервный капитал")
			s_BalanceValues.Add(FCode.BalanceLine1360, info)
			info = sb_CreateNewFactorInfoC3(FCode.BalanceLine1370, "Нераспределенная прибыль (непокрытый убыток)")
			s_BalanceValues.Add(FCode.BalanceLine1370, info)
			info = sb_CreateNewFactorInfoC3(FCode.BalanceLine1300, "Итого по разделу III", FCode.BalanceLine1700)
			s_BalanceValues.Add(FCode.BalanceLine1300, info)

			info = sb_CreateNewFactorInfoC4(FCode.BalanceLine1410, "Заемные средства")
			s_BalanceValues.Add(FCode.BalanceLine1410, info)
			info = sb_CreateNewFactorInfoC4(FCode.BalanceLine1420, "Отложенные налоговые обязательства")
			s_BalanceValues.Add(FCode.BalanceLine1420, info)
			info = sb_CreateNewFactorInfoC4(FCode.BalanceLine1430, "Оценочные обязательства")
			s_BalanceValues.Add(FCode.BalanceLine1430, info)
			info = sb_CreateNewFactorInfoC4(FCode.BalanceLine1450, "Прочие обязательства")
			s_BalanceValues.Add(FCode.BalanceLine1450, info)
			info = sb_CreateNewFactorInfoC4(FCode.BalanceLine1400, "Итого по разделу IV", FCode.BalanceLine1700)
			s_BalanceValues.Add(FCode.BalanceLine1400, info)

			info = sb_CreateNewFactorInfoC5(FCode.BalanceLine1510, "Заемные средства")
			s_BalanceValues.Add(FCode.BalanceLine1510, info)
			info = sb_CreateNewFactorInfoC5(FCode.BalanceLine1520, "Кредиторская задолженность")
			s_BalanceValues.Add(FCode.BalanceLine1520, info)
			info = sb_CreateNewFactorInfoC5(FCode.BalanceLine1530, "Доходы будущих периодов")
			s_BalanceValues.Add(FCode.BalanceLine1530, info)
			info = sb_CreateNewFactorInfoC5(FCode.BalanceLine1540, "Оценочные обязательства")
			s_BalanceValues.Add(FCode.BalanceLine1540, info)
			info = sb_CreateNewFactorInfoC5(FCode.BalanceLine1550, "Прочие обязательства")
			s_BalanceValues.Add(FCode.BalanceLine1550, info)
			info = sb_CreateNewFactorInfoC5(FCode.BalanceLine1500, "Итого по разделу V", FCode.BalanceLine1700)
			s_BalanceValues.Add(FCode.BalanceLine1500, info)

			' The liability balance 1700 closes sections III, IV and V (1300, 1400, 1500) and gets
			' no parent. Its third level is balanceAII.
			info = New CFactorInfo(FCode.BalanceLine1700, "БАЛАНС", FHierarchy.Pass, FHierarchy.balanceAII)
			s_BalanceValues.Add(FCode.BalanceLine1700, info)

		End Sub

#End Region
#Region "  Results  "
		''' <summary>
		''' Создать экземпляр CFactorInfo<para/>
		''' Вспомогательный статический метод, в дальнейшем будет удален 
		''' </summary>
		''' <param name="code"></param>
		''' <param name="name"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function sb_CreateNewFactorInfoR1(code As FCode, name As String) As CFactorInfo
			Return New CFactorInfo(code, name, FHierarchy.FinResults, FHierarchy.fSectionI)
		End Function
		''' <summary>
		''' Создать экземпляр CFactorInfo<para/>
		''' Вспомогательный статический метод, в дальнейшем будет удален 
		''' </summary>
		''' <param name="code"></param>
		''' <param name="name"></param>
		''' <param name="parentCode"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function sb_CreateNewFactorInfoR1(code As FCode, name As String, parentCode As FCode) As CFactorInfo
			Return New CFactorInfo(code, name, FHierarchy.FinResults, FHierarchy.fSectionI, parentCode)
		End Function

		''' <summary>
		''' Создать экземпляр CFactorInfo<para/>
		''' Вспомогательный статический метод, в дальнейшем будет удален 
		''' </summary>
		''' <param name="code"></param>
		''' <param name="name"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function sb_CreateNewFactorInfoR2(code As FCode, name As String) As CFactorInfo
			Return New CFactorInfo(code, name, FHierarchy.FinResults, FHierarchy.fSectionII)
		End Function
		''' <summary>
		''' Создать экземпляр CFactorInfo<para/>
		''' Вспомогательный статический метод, в дальнейшем будет удален 
		''' </summary>
		''' <param name="code"></param>
		''' <param name="name"></param>
		''' <param name="parentCode"></param>
		''' <returns></returns>
		''' <remarks></remarks>
		Private Shared Function sb_CreateNewFactorInfoR2(code As FCode, name As String, parentCode As FCode) As CFactorInfo
			Return New CFactorInfo(code, name, FHierarchy.FinResults, FHierarchy.fSectionII, parentCode)
		End Function
		Private Shared Sub InitResultValues()

			s_ResultValues = New Dictionary(Of FCode, CFactorInfo)

			' Parents form a single chain of totals: 2110 goes to 2100, then 2200, then 2300, then
			' 2400, then 2500. Each row must name the total directly above it.
			s_ResultValues.Add(FCode.ReportLine2110, sb_CreateNewFactorInfoR1(FCode.ReportLine2110, "Выручка", FCode.ReportLine2100))
			s_ResultValues.Add(FCode.ReportLine2120, sb_CreateNewFactorInfoR1(FCode.ReportLine2120, "Себестоимость продаж", FCode.ReportLine2100))
			s_ResultValues.Add(FCode.ReportLine2100, sb_CreateNewFactorInfoR1(FCode.ReportLine2100, "Валовая прибыль (убыток)", FCode.ReportLine2200))
			s_ResultValues.Add(FCode.ReportLine2210, sb_CreateNewFactorInfoR1(FCode.ReportLine2210, "Комерческие расходы", FCode.ReportLine2200))
			s_ResultValues.Add(FCode.ReportLine2220, sb_CreateNewFactorInfoR1(FCode.ReportLine2220, "Управленческие расходы", FCode.ReportLine2200))
			s_ResultValues.Add(FCode.ReportLine2200, sb_CreateNewFactorInfoR1(FCode.ReportLine2200, "Прибыль (убыток) от продаж", FCode.ReportLine2300))
			s_ResultValues.Add(FCode.ReportLine2310, sb_CreateNewFactorInfoR1(FCode.ReportLine2310, "Доходы от участия в других организациях", FCode.ReportLine2300))
			s_ResultValues.Add(FCode.ReportLine2320, sb_CreateNewFactorInfoR1(FCode.ReportLine2320, "Проценты к получению", FCode.ReportLine2300))
			s_ResultValues.Add(FCode.ReportLine2330, sb_CreateNewFactorInfoR1(FCode.ReportLine2330, "Проценты к уплате", FCode.ReportLine2300))
			s_ResultValues.Add(FCode.ReportLine2340, sb_CreateNewFactorInfoR1(FCode.ReportLine2340, "Прочие доходы", FCode.ReportLine2300))
			s_ResultValues.Add(FCode.ReportLine2350, sb_CreateNewFactorInfoR1(FCode.ReportLine2350, "Прочие расходы", FCode.ReportLine2300))
			s_ResultValues.Add(FCode.ReportLine2300, sb_CreateNewFactorInfoR1(FCode.ReportLine2300, "Прибыль (убыток) до налогообложения", FCode.ReportLine2400))
			s_ResultValues.Add(FCode.ReportLine2410, sb_CreateNewFactorInfoR1(FCode.ReportLine2410, "Текущий налог на прибыль", FCode.ReportLine2400))
			' 2421 is the only row between 2410 and 2430 built without a parent code.
			s_ResultValues.Add(FCode.ReportLine2421, sb_CreateNewFactorInfoR1(FCode.ReportLine2421, "в т.ч. постоянные налоговые обязательства (активы)"))
			s_ResultValues.Add(FCode.ReportLine2430, sb_CreateNewFactorInfoR1(FCode.ReportLine2430, "Изменение отложенных налоговых обязательств", FCode.ReportLine2400))
			s_ResultValues.Add(FCode.ReportLine2450, sb_CreateNewFactorInfoR1(FCode.ReportLine2450, "Изменение отложенных налоговых активов", FCode.ReportLine2400))
			s_ResultValues.Add(FCode.ReportLine2460, sb_CreateNewFactorInfoR1(FCode.ReportLine2460, "Прочее", FCode.ReportLine2400))
			' This is built directly rather than through the R1 helper, with the same section
			' (fSectionI). Its parent 2500 is a section II row.
			s_ResultValues.Add(FCode.ReportLine2400, New CFactorInfo(FCode.ReportLine2400, "Чистая прибыль (убыток)", FHierarchy.FinResults, FHierarchy.fSectionI, FCode.ReportLine2500))

			s_ResultValues.Add(FCode.ReportLine2510, sb_CreateNewFactorInfoR2(FCode.ReportLine2510, "Результат от переоценки внеоборотных активов, не включаемый в чистую прибыль (убыток) периода", FCode.ReportLine2500))
			s_ResultValues.Add(FCode.ReportLine2520, sb_CreateNewFactorInfoR2(FCode.ReportLine2520, "Результат от прочих операций, не включаемый в чистую прибыль (убыток) периода", FCode.ReportLine2500))
			' 2500, 2900 and 2910 are built without a parent code, so each ends its chain.
			s_ResultValues.Add(FCode.ReportLine2500, sb_CreateNewFactorInfoR2(FCode.ReportLine2500, "Совокупный финансовый результат периода"))
			s_ResultValues.Add(FCode.ReportLine2900, sb_CreateNewFactorInfoR2(FCode.ReportLine2900, "Базовая прибыль (убыток) на акцию"))
			s_ResultValues.Add(FCode.ReportLine2910, sb_CreateNewFactorInfoR2(FCode.ReportLine2910, "Разводненная прибыль (убыток) на акцию"))
		End Sub
#End Region
	End Class

	Public Class XmlDoc

		Private _file As String
		Private _document As Xml.XmlDocument
		Private _error As Exception

		Private _year As Integer = Integer.MinValue
		''' <summary>
		''' Only the path is stored. The file is not opened until Document is first read.
		''' </summary>
		Sub New(ByVal [file] As String)
			_file = [file]
		End Sub

		Public ReadOnly Property Document As Xml.XmlDocument
			Get
				' The document object is assigned only after Load succeeds. If Load throws, the
				' next read tries to load the file again.
				If _document Is Nothing Then
					Dim doc As New Xml.XmlDocument
					doc.Load(_file)
					_document = doc
				End If
				Return _document
			End Get
		End Property

		Public Property [Error] As Exception
			Get
				Return _error
			End Get
			Friend Set(ByVal value As Exception)
				_error = value
			End Set
		End Property

		Dim _multiplier As Integer = Integer.MinValue
		Public ReadOnly Property Year As Integer
			Get
				' Integer.MinValue means "not found yet". If no year is found, the value stays
				' MinValue and the file is searched again on every read.
				If _year = Integer.MinValue Then
					' Only direct children of the root element are searched. The name match
					' ignores case through ToLower, and the first match wins.
					Dim node As Xml.XmlNode = Document.DocumentElement.ChildNodes.Cast(Of Xml.XmlNode).FirstOrDefault(Function(n) n.Name.ToLower = "документ")
					Dim v As Integer
					' A matching element is expected to carry ОтчетГод. The attribute indexer
					' returns Nothing for a missing name, which leaves the year unset. Text that
					' does not parse as an integer leaves the year unset.
					If node IsNot Nothing AndAlso node.Attributes IsNot Nothing AndAlso node.Attributes("ОтчетГод") IsNot Nothing AndAlso Integer.TryParse(node.Attributes("ОтчетГод").Value, v) = True Then
						_year = v
					End If
				End If
				Return _year
			End Get
		End Property
		''' <summary>
		''' Множитель размерности формы 1С<para/>
		''' (в тысячах рублей или в миллионах рублей)
		''' </summary>
		''' <value></value>
		''' <returns></returns>
		''' <remarks></remarks>
		Public ReadOnly Property Multiplier1C As Integer

			Get
				If _multiplier = Integer.MinValue Then
					' 1000 is stored before the file is read. So if the element is missing, its
					' attribute does not parse, or reading throws, the result is 1000 and later
					' reads do not search again.
					_multiplier = 1000
					' The same element lookup as in Year: root children only, case-insensitive,
					' first match.
					Dim node As Xml.XmlNode = Document.DocumentElement.ChildNodes.Cast(Of Xml.XmlNode).FirstOrDefault(Function(n) n.Name.ToLower = "документ")
					Dim v As Integer
					' The same check as in Year: a missing ОКЕИ attribute leaves the default
					' of 1000.
					If node IsNot Nothing AndAlso node.Attributes IsNot Nothing AndAlso node.Attributes("ОКЕИ") IsNot Nothing AndAlso Integer.TryParse(node.Attributes("ОКЕИ").Value, v) = True Then
						' Only the value 385 selects 1,000,000. Every other parsed value gives
						' 1000. For example, a form figure of 5 stands for 5,000 by default and
						' for 5,000,000 under 385.
						If v = 385 Then
							_multiplier = 1000000
						Else
							_multiplier = 1000
						End If
					End If
				End If
				Return _multiplier
			End Get

		End Property
	End Class
End Namespace
