' Manages per-manager license profiles kept in a LicenseStorage and answers licensing questions
' from the shared CurrentLicense. Each method that touches storage opens a fresh LicenseStorage
' and works on its Managers or Flags collections. Every such method calls ResetState in a Finally
' block, so no storage state carries over from one call to the next. License text is parsed into a
' linked chain of LicenseResponse objects, which LoadLicenses walks, verifies and copies into
' stored profiles and returned LicenseInfo objects. Callers must assign the MatchManager and
' FilterManagers delegates before any method that invokes them runs.
Imports log4net

Namespace CreditorClaims
Friend Class LicenseManager2

#Region "Делегаты"

  ''' <summary>
  ''' Supplied by callers to decide whether a name belongs to the online license; GetManagerLicense
  ''' and ManagerExists consult it.
  ''' </summary>
  Public Delegate Function ManagerMatcher( _
      ByVal lastName As String, _
      ByVal middleName As String, _
      ByVal firstName As String) As Boolean

  ''' <summary>
  ''' Post-processes the list built by ListManagers when filtering is requested, and its return
  ''' value replaces that list.
  ''' </summary>
  Public Delegate Function ManagerFilter( _
      ByVal managers As ArrayList) As ArrayList

#End Region

  ''' <summary>
  ''' Unpacked license read by the matched-name branch of GetManagerLicense, by GetTrialStartDate
  ''' and, when IsLicensed is set, by the count accessors; it must be assigned before those run.
  ''' </summary>
  Public Shared CurrentLicense As GARTARO.ServerLicense.Models.license_unpacked

  ''' <summary>
  ''' Contract number placed on LicenseInfo objects built from CurrentLicense rather than from a
  ''' stored profile.
  ''' </summary>
  Public Shared DefaultContractNumber As String

  Public Shared MatchManager As ManagerMatcher

  Public Shared FilterManagers As ManagerFilter

  Private Shared Log As ILog = LogManager.GetLogger(GetType(LicenseManager2))

  Public Shared Remark As String = String.Empty

  Public Shared IsLicensed As Boolean = False

  Public Shared IsTrialChecked As Boolean = False

  Public Shared IsUpdateRequired As Boolean = False

  Public Shared IsRegistered As Boolean = False

  Public Shared Function GetProductName() As String
    Return "AMA"
  End Function

  Public Shared Function CreateSystemInfo(ByVal infoLevel As Integer) As SystemInfo
    Return New SystemInfo(infoLevel)
  End Function

  ''' <summary>
  ''' Returns True as soon as one stored profile passes VerifyLicense with its own developer package
  ''' and info level. A verification exception just moves on to the next profile, and an empty store
  ''' gives False.
  ''' </summary>
  Public Shared Function ActivateAnyManager() As Boolean
    Dim storage As New LicenseStorage
    Try
      For Each profile As ProfileSettings In storage.Managers
        Try
          LicenseKeys.VerifyLicense(profile.DeveloperPackage, profile, profile.MachineInfoLevel)
          Return True
        Catch ex As Exception
        End Try
      Next
      Return False
    Finally
      storage.ResetState()
    End Try
  End Function

  Public Shared Function HasValidLicense() As Boolean
    ' Needs both the flag and a loaded license; And evaluates both sides, but neither side can
    ' throw here.
    If IsLicensed And CurrentLicense IsNot Nothing Then
      Return True
    Else
      Return False
    End If
  End Function

  Public Shared Function GetTrialStartDate() As Date
    ' Throws if CurrentLicense is not set or if its trial start text does not parse as a date.
    Return Date.Parse(CurrentLicense.trial_date_start)
  End Function

  Public Shared Function IsTrialExpired() As Boolean
    ' Creating the usage flag first makes GetUsageDate read a stored value instead of falling back
    ' to the current time.
    EnsureUsageFlag()
    ' Counts as expired once now has reached the stored usage date. For a flag created just above,
    ' that date is the moment of creation, so the result is True at once.
    Dim expired As Boolean = Date.Compare(Date.Now, GetUsageDate()) >= 0
    If expired Then
      ' Each expired check moves the stored usage date forward to now, so the next comparison is
      ' made against this moment.
      SaveUsageDate()
    End If
    Return expired
  End Function

  ''' <summary>
  ''' When licensed, gives True once the stored manager count reaches or exceeds manager_count. For
  ''' example, 5 managers against a limit of 5 gives True and 4 gives False. When not licensed, the
  ''' result is always True.
  ''' </summary>
  Public Shared Function IsManagerCountWithinLimit() As Boolean
    If IsLicensed Then
      Dim managerCount As Integer = OBVEVO.Data.BO.ManagerBO.GetAll(Nothing).Manager.Count
      Dim allowedCount As Integer = CurrentLicense.manager_count
      If managerCount >= allowedCount Then
        Return True
      Else
        Return False
      End If
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Debtor limit taken from CurrentLicense when licensed, otherwise 0.
  ''' </summary>
  Public Shared ReadOnly Property DeptorCountFromLicenseOnline() As Integer
    Get
      If IsLicensed Then
        Return CurrentLicense.debtors_count
      Else
        Return 0
      End If
    End Get
  End Property

  ''' <summary>
  ''' Builds one LicenseInfo per stored profile and marks it registered only when VerifyLicense does
  ''' not throw, so unverified profiles still appear. With applyFilter set, the FilterManagers
  ''' delegate must be assigned.
  ''' </summary>
  Public Shared Function ListManagers(Optional ByVal applyFilter As Boolean = True) As ArrayList
    Dim managers As New ArrayList
    Dim storage As New LicenseStorage
    Dim profile As ProfileSettings
    Try
      For Each profile In storage.Managers
        Dim registered As Boolean = False
        Try
          LicenseKeys.VerifyLicense(profile.DeveloperPackage, profile, profile.MachineInfoLevel)
          registered = True
        Catch ex As Exception
        End Try
        ' Uses the 11-argument constructor, so TerminalCount is carried over from the profile.
        managers.Add(New LicenseInfo(profile.LastName, profile.MiddleName, profile.FirstName, profile.RegistrarName, profile.KeyDate, registered, profile.MaxDeptors, profile.SupportKeyDate, profile.TerminalCount, profile.ElrolorNumber, profile.ContractNumber))
      Next
      If applyFilter Then
        managers = FilterManagers.Invoke(managers)
      End If
      Return managers
    Finally
      storage.ResetState()
    End Try
  End Function

  ''' <summary>
  ''' With requestOnly, the profile is built and returned without touching storage. Otherwise the
  ''' profile is rejected with an exception if its RegistrarName is already stored, and only a new
  ''' name is added, saved and logged.
  ''' </summary>
  Public Shared Function AddManager( _
      ByVal lastName As String, _
      ByVal middleName As String, _
      ByVal firstName As String, _
      ByVal elrolorNumber As String, _
      Optional ByVal requestOnly As Boolean = False) As ProfileSettings
    Dim profile As New ProfileSettings
    profile.LastName = lastName
    profile.FirstName = firstName
    profile.MiddleName = middleName
    profile.ElrolorNumber = elrolorNumber
    If requestOnly Then
      Return profile
    Else
      Dim storage As New LicenseStorage
      Try
        ' Duplicates are detected by RegistrarName, which is read after the name fields above have
        ' been assigned.
        If storage.Managers.ContainsName(profile.RegistrarName) Then
          Throw New Exception("Запрос на имя " & profile.RegistrarName & " уже существует")
        End If
        storage.Managers.AddProfile(profile)
        storage.Save()
        Log.InfoFormat("Create license: {0} {1} {2}, elrolor number: {3}", profile.LastName, profile.FirstName, profile.MiddleName, profile.ElrolorNumber)
        Return profile
      Finally
        storage.ResetState()
      End Try
    End If
  End Function

  ''' <summary>
  ''' Looks up the profile by registrar name, removes it and saves. The log line is written before
  ''' Save, so a failed save still leaves a delete entry in the log.
  ''' </summary>
  Public Shared Sub DeleteManager(ByVal registrarName As String)
    Dim storage As New LicenseStorage
    Try
      Dim managers As ProfileSettingsList = storage.Managers
      managers.RemoveProfile(managers(registrarName))
      Log.InfoFormat("Delete license: {0}", registrarName)
      storage.Save()
    Finally
      storage.ResetState()
    End Try
  End Sub

  ''' <summary>
  ''' Returns True when a profile is stored under the RegistrarName for these names. When the lookup
  ''' raises ProfileNotFoundException, the answer comes from the MatchManager delegate instead.
  ''' </summary>
  Public Shared Function ManagerExists( _
      ByVal lastName As String, _
      ByVal middleName As String, _
      ByVal firstName As String) As Boolean
    Dim storage As New LicenseStorage
    Try
      Dim profile As New ProfileSettings
      profile.LastName = lastName
      profile.FirstName = firstName
      profile.MiddleName = middleName
      profile = storage.Managers(profile.RegistrarName)
      Return profile IsNot Nothing
    Catch ex As ProfileNotFoundException
      Return MatchManager.Invoke(lastName, middleName, firstName)
    Finally
      storage.ResetState()
    End Try
  End Function

  ''' <summary>
  ''' Names accepted by MatchManager get a LicenseInfo built from CurrentLicense. All other names
  ''' fall back to the stored profile, as does any exception raised in that branch, and
  ''' ProfileNotFoundException is thrown when no profile exists.
  ''' </summary>
  Public Shared Function GetManagerLicense( _
      ByVal lastName As String, _
      ByVal middleName As String, _
      ByVal firstName As String) As LicenseInfo
    Dim storage As New LicenseStorage
    Dim profile As New ProfileSettings
    profile.LastName = lastName
    profile.FirstName = firstName
    profile.MiddleName = middleName
    Try
      If MatchManager.Invoke(lastName, middleName, firstName) Then
        Dim trialStart As Date
        ' A trial start produces a trial whose key and support dates both equal that start date;
        ' the 10-argument constructor leaves TerminalCount at 0.
        If CurrentLicense.trial_date_start <> Nothing Then
          trialStart = Date.Parse(CurrentLicense.trial_date_start)
          Return New LicenseInfo(lastName, middleName, firstName, lastName & " " & firstName & " " & middleName, trialStart, True, CurrentLicense.debtors_count, trialStart, profile.ElrolorNumber, DefaultContractNumber)
        End If
        ' Non-trial licenses get a key date whose year equals the year of
        ' LicenseInfo.NeverExpiresDate, so IsTrial is False for them.
        Dim keyDate As New Date(2099, 10, 1)
        Dim supportDate As Date = Date.Parse(CurrentLicense.tech_support)
        Return New LicenseInfo(lastName, middleName, firstName, lastName & " " & firstName & " " & middleName, keyDate, True, CurrentLicense.debtors_count, supportDate, CurrentLicense.terminal_count, profile.ElrolorNumber, DefaultContractNumber)
      End If
      Try
        profile = storage.Managers(profile.RegistrarName)
      Catch notFound As ProfileNotFoundException
        Throw New ProfileNotFoundException()
      End Try
      If profile Is Nothing Then
        Throw New ProfileNotFoundException()
      End If
      Return New LicenseInfo(profile.LastName, profile.MiddleName, profile.FirstName, profile.RegistrarName, profile.KeyDate, True, profile.MaxDeptors, profile.SupportKeyDate, profile.TerminalCount, profile.ElrolorNumber, profile.ContractNumber)
    Catch ex As Exception
      Try
        profile = storage.Managers(profile.RegistrarName)
      Catch missing As ProfileNotFoundException
        Throw New ProfileNotFoundException()
      End Try
      If profile Is Nothing Then
        Throw New ProfileNotFoundException()
      End If
      Return New LicenseInfo(profile.LastName, profile.MiddleName, profile.FirstName, profile.RegistrarName, profile.KeyDate, True, profile.MaxDeptors, profile.SupportKeyDate, profile.TerminalCount, profile.ElrolorNumber, profile.ContractNumber)
    Finally
      storage.ResetState()
    End Try
  End Function

  ''' <summary>
  ''' Searches every stored profile against every date from the first day of year 10 to the last day
  ''' of year 99, with 2000 added to each year. That is up to 32,872 checksum codes per profile,
  ''' each compared with the trimmed supportCode. Returns the matching registrar name, or an empty
  ''' string when nothing matches.
  ''' </summary>
  Public Shared Function FindManagerByKey(ByVal supportCode As String, ByRef updated As Boolean) As String
    Dim storage As New LicenseStorage
    Try
      updated = False
      For Each profile As ProfileSettings In storage.Managers
        For year As Integer = 10 To 99
          ' Months run from 12 down to 1, so later months within a year are tried first.
          For month As Integer = 12 To 1 Step -1
            For day As Integer = 1 To Date.DaysInMonth(2000 + year, month)
              Dim code As String = ChecksumFormatter.ComputeChecksumCode(day, profile.LastName, profile.FirstName, profile.MiddleName, year, month)
              If supportCode.Trim().Equals(code) Then
                ' Only a profile that has a developer package and a never-expiring key year gets
                ' its support date stored. Any other match returns the name with updated left
                ' False.
                If profile.DeveloperPackage Is Nothing OrElse profile.KeyDate.Year <> LicenseInfo.NeverExpiresDate.Year Then
                  Return profile.RegistrarName
                End If
                ' The matched day, month and loop year offset by 2000 become the new support date,
                ' and that date is saved.
                profile.SupportKeyDate = New Date(2000 + year, month, day)
                storage.Save()
                updated = True
                Return profile.RegistrarName
              End If
            Next
          Next
        Next
      Next
      Return String.Empty
    Finally
      storage.ResetState()
    End Try
  End Function

  ''' <summary>
  ''' Parses the license text into a chain of responses and sizes the result by ResponseCount.
  ''' Responses whose lookup gives Nothing are skipped without advancing index, which leaves Nothing
  ''' entries at the end of the array. If VerifyLicense throws, the exception leaves the method
  ''' before Save, so none of the changes from this text are stored.
  ''' </summary>
  Public Shared Function LoadLicenses(ByVal licenseText As String) As LicenseInfo()
    Dim storage As New LicenseStorage
    Try
      Dim response As LicenseResponse = LicenseKeys.ParseLicense(licenseText)
      Dim licenses(response.ResponseCount - 1) As LicenseInfo
      Dim index As Integer = 0
      Do While response IsNot Nothing
        Dim profile As ProfileSettings = storage.Managers(response.RegistrarName)
        If profile IsNot Nothing Then
          ' The edition code selects the machine info level: 5 gives 1, 6 gives 2, and anything
          ' above 8 gives 3. Every other code, for example 7, gives 0.
          Dim infoLevel As Integer = 0
          If response.EditionCode = 5 Then
            infoLevel = 1
          End If
          If response.EditionCode = 6 Then
            infoLevel = 2
          End If
          If response.EditionCode > 8 Then
            infoLevel = 3
          End If
          ' Verification runs before any field is copied, so a rejected response leaves the
          ' profile unchanged.
          LicenseKeys.VerifyLicense(response.DeveloperPackage, profile, infoLevel)
          profile.InitDate = response.InitDate
          profile.KeyDate = response.KeyDate
          profile.DeveloperPackage = response.DeveloperPackage
          profile.MachineInfoLevel = infoLevel
          profile.MaxDeptors = response.MaxDebtors
          profile.TerminalCount = response.TerminalCount
          profile.SupportKeyDate = response.SupportKeyDate
          profile.ContractNumber = response.ContractNumber
          licenses(index) = New LicenseInfo(profile.LastName, profile.MiddleName, profile.FirstName, profile.RegistrarName, profile.KeyDate, True, response.MaxDebtors, profile.SupportKeyDate, profile.TerminalCount, profile.ElrolorNumber, profile.ContractNumber)
          With licenses(index)
            ' A manager record, and with it a login, is created only when the database reports Ok;
            ' a positive debtor limit is passed as the flag.
            If OBVEVO.Data.DB.GetStatusDB() = OBVEVO.Data.DB.StatusDB.Ok Then
              licenses(index).Login = OBVEVO.Data.BO.ManagerBO.CreateManagerRecord(.FirstName, .MiddleName, .LastName, .ElrolorNumber, (.MaxDebtors > 0)).login
            End If
          End With
          index += 1
        End If
        response = response.NextResponse
      Loop
      ' A single Save after the whole chain stores every updated profile together.
      storage.Save()
      Return licenses
    Finally
      storage.ResetState()
    End Try
  End Function

  ''' <summary>
  ''' Parameters come in the order first name, last name, middle name, unlike the other methods
  ''' here. Every profile matching all three names gets the number, and storage is saved even when
  ''' nothing matched.
  ''' </summary>
  Public Shared Sub SetElrolorNumber( _
      ByVal firstName As String, _
      ByVal lastName As String, _
      ByVal middleName As String, _
      ByVal elrolorNumber As String)
    Dim storage As New LicenseStorage
    Try
      For Each profile As ProfileSettings In storage.Managers
        If profile IsNot Nothing AndAlso (profile.FirstName = firstName And profile.LastName = lastName And profile.MiddleName = middleName) Then
          profile.ElrolorNumber = elrolorNumber
        End If
      Next
      storage.Save()
    Finally
      storage.ResetState()
    End Try
  End Sub

  ''' <summary>
  ''' Empties the developer package of the named profile and saves; when the lookup gives Nothing,
  ''' nothing changes.
  ''' </summary>
  Public Shared Sub ClearDeveloperPackage(ByVal registrarName As String)
    Dim storage As New LicenseStorage
    Try
      Dim profile As ProfileSettings = storage.Managers(registrarName)
      If profile IsNot Nothing Then
        profile.DeveloperPackage = String.Empty
        storage.Save()
      End If
    Finally
      storage.ResetState()
    End Try
  End Sub

  ''' <summary>
  ''' Without the usage flag, the current time is returned and nothing is stored.
  ''' </summary>
  Public Shared Function GetUsageDate() As Date
    Dim storage As New LicenseStorage
    Try
      If Not storage.Flags.ContainsName("__UD__") Then
        Return Date.Now
      End If
      Return storage.Flags("__UD__").AsDateTime
    Finally
      storage.ResetState()
    End Try
  End Function

  ''' <summary>
  ''' Stamps the usage flag with the current time, creating the flag when it is absent.
  ''' </summary>
  Public Shared Sub SaveUsageDate()
    Dim storage As New LicenseStorage
    Try
      If Not storage.Flags.ContainsName("__UD__") Then
        storage.Flags.Add(New ConfigItem("__UD__", Date.Now))
      Else
        storage.Flags("__UD__").AsDateTime = Date.Now
      End If
      storage.Save()
    Finally
      storage.ResetState()
    End Try
  End Sub

  ''' <summary>
  ''' Creates the usage flag with the current time only when it is missing and leaves an existing
  ''' value untouched; Save runs either way.
  ''' </summary>
  Public Shared Sub EnsureUsageFlag()
    Dim storage As New LicenseStorage
    Try
      If Not storage.Flags.ContainsName("__UD__") Then
        storage.Flags.Add(New ConfigItem("__UD__", Date.Now))
      End If
      storage.Save()
    Finally
      storage.ResetState()
    End Try
  End Sub

End Class

''' <summary>
''' Summary of one manager's license, built by LicenseManager2 and rendered as Russian status text
''' by KeyState and ToString; Login is filled in after construction.
''' </summary>
Public Class LicenseInfo

  Friend LastName As String

  Friend MiddleName As String

  Friend FirstName As String

  Friend DisplayName As String

  Friend KeyDate As Date = UnsetDate

  Friend Login As String = String.Empty

  Friend IsRegistered As Boolean = False

  Friend MaxDebtors As Integer = 0

  Friend SupportDate As Date = UnsetDate

  Friend TerminalCount As Integer

  Friend ElrolorNumber As String = String.Empty

  Friend ContractNumber As String = String.Empty

  Private Shared Log As ILog = LogManager.GetLogger(GetType(LicenseInfo))

  ''' <summary>
  ''' Only its year is compared: a key in this year counts as permanent, and any earlier year counts
  ''' as a trial.
  ''' </summary>
  Friend Shared NeverExpiresDate As New Date(2099, 10, 1)

  ''' <summary>
  ''' In KeyState and ToString, support dates in this year or earlier count as never activated.
  ''' </summary>
  Friend Shared UnsetDate As New Date(1900, 1, 1)

  Public Sub New( _
      ByVal surname As String, _
      ByVal patronymic As String, _
      ByVal givenName As String, _
      ByVal displayText As String, _
      ByVal keyExpiry As Date, _
      ByVal registered As Boolean, _
      ByVal maxDebtorCount As Integer, _
      ByVal supportExpiry As Date, _
      ByVal terminals As Integer, _
      ByVal elrolor As String, _
      ByVal contract As String)

    Me.LastName = surname
    Me.MiddleName = patronymic
    Me.FirstName = givenName
    Me.DisplayName = displayText
    Me.KeyDate = keyExpiry
    Me.IsRegistered = registered
    Me.MaxDebtors = maxDebtorCount
    Me.SupportDate = supportExpiry
    Me.TerminalCount = terminals
    Me.ElrolorNumber = elrolor
    Me.ContractNumber = contract
  End Sub

  ''' <summary>
  ''' Same as the other constructor but without terminals, so TerminalCount stays 0 and no terminal
  ''' text is rendered.
  ''' </summary>
  Public Sub New( _
      ByVal surname As String, _
      ByVal patronymic As String, _
      ByVal givenName As String, _
      ByVal displayText As String, _
      ByVal keyExpiry As Date, _
      ByVal registered As Boolean, _
      ByVal maxDebtorCount As Integer, _
      ByVal supportExpiry As Date, _
      ByVal elrolor As String, _
      ByVal contract As String)

    Me.LastName = surname
    Me.MiddleName = patronymic
    Me.FirstName = givenName
    Me.DisplayName = displayText
    Me.KeyDate = keyExpiry
    Me.IsRegistered = registered
    Me.MaxDebtors = maxDebtorCount
    Me.SupportDate = supportExpiry
    Me.ElrolorNumber = elrolor
    Me.ContractNumber = contract
  End Sub

  Friend ReadOnly Property IsTrial() As Boolean
    Get
      Return KeyDate.Year < NeverExpiresDate.Year
    End Get
  End Property

  Friend ReadOnly Property IsExpired() As Boolean
    Get
      ' A trial key gets 45 days of grace after KeyDate; a permanent key is never reported as
      ' expired.
      Return IsTrial AndAlso (Date.Compare(Date.Now, KeyDate.AddDays(45)) > 0)
    End Get
  End Property

  Friend ReadOnly Property IsSupportExpired() As Boolean
    Get
      Return Date.Compare(Date.Now, SupportDate) > 0
    End Get
  End Property

  ''' <summary>
  ''' Builds the status text without the display name. The first part is chosen in this order:
  ''' trial, support never activated, support ended, or support active. The debtor limit is then
  ''' added, followed by the terminal count when it is non-zero. For example, a permanent key with
  ''' active support, MaxDebtors 0 and TerminalCount 2 gives the updates-until text, the unlimited
  ''' text and a terminal count of 2.
  ''' </summary>
  Public ReadOnly Property KeyState() As String
    Get
      If IsRegistered Then
        Dim key As String = String.Empty
        If Me.IsTrial Then
          key = String.Format("ключ регистрации годен до {0:d}", KeyDate.AddDays(45))
        ElseIf SupportDate.Year <= UnsetDate.Year Then
          key = String.Format("зарегистрирован, поддержка не активирована")
        ElseIf Me.IsSupportExpired Then
          key = String.Format("зарегистрирован, поддержка ЗАКОНЧЕНА {0:d}", SupportDate)
        Else
          key = String.Format("зарегистрирован, обновления до {0:d}", SupportDate)
        End If

        If MaxDebtors = 0 Then
          key += ", число предприятий НЕОГРАНИЧЕНО "
        Else
          key += String.Format(", число предприятий {0}", MaxDebtors)
        End If

        If TerminalCount = 0 Then
        Else
          key += String.Format(", число одновременно запущеных копий на терминальном сервере {0}", TerminalCount)
        End If

        Return key
      Else
        Return String.Format("ожидание ключа")
      End If
    End Get
  End Property

#Region "Overrides"

  ''' <summary>
  ''' Mirrors KeyState but puts the status in parentheses after DisplayName, so a change to one
  ''' ladder needs the same change in the other.
  ''' </summary>
  Public Overrides Function ToString() As String
    If IsRegistered Then
      Dim key As String = String.Empty
      If Me.IsTrial Then
        key = String.Format("{0} (ключ регистрации годен до {1:d})", Me.DisplayName, KeyDate.AddDays(45))
      ElseIf SupportDate.Year <= UnsetDate.Year Then
        key = String.Format("{0} (зарегистрирован, поддержка не активирована)", Me.DisplayName)
      ElseIf Me.IsSupportExpired Then
        key = String.Format("{0} (зарегистрирован, поддержка ЗАКОНЧЕНА {1:d})", Me.DisplayName, SupportDate)
      Else
        key = String.Format("{0} (зарегистрирован, обновления до {1:d})", Me.DisplayName, SupportDate)
      End If

      If MaxDebtors = 0 Then
        key += ", число предприятий НЕОГРАНИЧЕНО "
      Else
        key += String.Format(", число предприятий {0}", MaxDebtors)
      End If

      If TerminalCount = 0 Then
      Else
        key += String.Format(", число одновременно запущеных копий на терминальном сервере {0}", TerminalCount)
      End If

      Return key
    Else
      Return String.Format("{0} (ожидание ключа регистрации)", Me.DisplayName)
    End If

  End Function

#End Region

End Class

''' <summary>
''' One node in the chain of parsed license responses; NextResponse links to the next node and is
''' Nothing on the last one.
''' </summary>
Friend Class LicenseResponse

  Friend EditionCode As Integer = 0

  Friend Version As Integer = 0

  Friend RegistrarName As String = String.Empty

  Friend InitDate As Date = Date.Today

  Friend KeyDate As Date = LicenseInfo.UnsetDate

  Friend MaxDebtors As Integer = 0

  Friend TerminalCount As Integer = 0

  Friend DeveloperPackage As String = String.Empty

  Friend NextResponse As LicenseResponse = Nothing

  Friend SupportKeyDate As Date = LicenseInfo.UnsetDate

  Friend ContractNumber As String = String.Empty

  ''' <summary>
  ''' Counts the nodes from this one to the end of the chain. A node with two successors gives 3,
  ''' and a single node gives 1.
  ''' </summary>
  Public ReadOnly Property ResponseCount() As Integer
    Get
      Dim count As Integer = 1

      Dim item As LicenseResponse = Me
      Do Until item.NextResponse Is Nothing
        item = item.NextResponse
        count += 1
      Loop

      Return count
    End Get
  End Property

End Class
End Namespace
