' Holds the process-wide licensing state for manager accounts and wraps a persistent store of
' per-manager license records, with display objects built from those records. The shared fields
' (the unpacked license, contract number, flags and two caller-supplied delegates) are set from
' outside and read by the static methods here. Each method that opens a LicenseStore does its
' work, saves if it changed anything, and resets the store in a Finally block, so no store
' instance outlives one call. License responses come in as a linked chain of LicenseResponse
' nodes, are checked by LicenseCrypto, copied onto matching stored records and returned as
' LicenseInfo objects. LicenseInfo turns key and support dates into the status texts shown to the
' user.
Option Strict On
Imports OBVEVO.Data
Imports OBVEVO.Data.BO
Imports GARTARO.ServerLicense.Models
Imports log4net

Namespace ManagerProcedureForms

    ''' <summary>
    ''' Static facade over the license store; it needs no instance state, and every member is
    ''' Shared.
    ''' </summary>
    Friend Class LicenseManager2
        ''' <summary>
        ''' Unpacked license for the running installation; read only after HasLicense is checked,
        ''' except in GetTrialStartDate and GetLicenseInfo, which expect it to be set.
        ''' </summary>
        Public Shared CurrentLicense As license_unpacked
        ''' <summary>
        ''' Copied into the LicenseInfo that GetLicenseInfo builds for a user accepted by
        ''' CheckUserDelegate.
        ''' </summary>
        Public Shared ContractNumber As String
        ''' <summary>
        ''' Must be assigned before ManagerExists meets a name missing from the store, because it is
        ''' invoked without a null check there.
        ''' </summary>
        Public Shared CheckUserDelegate As CheckUserHandler
        ''' <summary>
        ''' Must be assigned before GetManagerList is called with applyFilter True; invoking an
        ''' unassigned delegate throws NullReferenceException.
        ''' </summary>
        Public Shared FilterHandler As FilterManagersHandler
        Private Shared log As ILog = LogManager.GetLogger(GetType(LicenseManager2))
        Public Shared StatusText As String = String.Empty
        ''' <summary>
        ''' Gates every shown read of CurrentLicense in IsLicenseValid, IsManagerCountWithinLimit
        ''' and DeptorCountFromLicenseOnline, so it should only be True while CurrentLicense is set.
        ''' </summary>
        Public Shared HasLicense As Boolean = False
        Public Shared IsOnline As Boolean = False
        Public Shared IsVerified As Boolean = False
        Public Shared IsActivated As Boolean = False

        Public Sub New()
        End Sub

        Public Shared Function GetProductName() As String
            Return "AMA"
        End Function

        Public Shared Function CreateSnapshot(ByVal infoLevel As Integer) As SystemInfo
            Return New SystemInfo(infoLevel)
        End Function

        ''' <summary>
        ''' Returns True as soon as one stored record passes verification; exceptions from failing
        ''' records are swallowed so the loop moves on, and an empty store or no passing record
        ''' gives False.
        ''' </summary>
        Public Shared Function RefreshAllManagers() As Boolean
            Dim fb As New LicenseStore()
            Try
                For Each mr As ManagerRecord In fb.Managers
                    Try
                        LicenseCrypto.VerifyLicense(mr.DeveloperPackage, mr, mr.MachineInfoLevel)
                        Return True

                    Catch
                    End Try
                Next
                Return False
            Finally
                fb.Reset()
            End Try
        End Function

        Public Shared Function IsLicenseValid() As Boolean
            ' Non-short-circuit And evaluates both operands, which is harmless here because
            ' neither can throw.
            If HasLicense And CurrentLicense IsNot Nothing Then
                Return True
            End If

            Return False
        End Function

        Public Shared Function GetTrialStartDate() As DateTime
            ' Throws if CurrentLicense is Nothing or its trial start text is not a parseable date.
            Return DateTime.Parse(CurrentLicense.trial_date_start)
        End Function

        ''' <summary>
        ''' Compares the current time with the stored usage-date flag; once that moment has been
        ''' reached, the flag is restamped with the current time.
        ''' </summary>
        Public Shared Function IsTrialPeriodOver() As Boolean

            Dim TrialHasExpired As Boolean
            ' Creates the flag first so GetUsageDate reads a stored value and not its fallback of
            ' the current time.
            EnsureUsageDate()
            Dim ExpirationDate As DateTime = GetUsageDate()
            TrialHasExpired = DateTime.Compare(DateTime.Now, ExpirationDate) >= 0
            If TrialHasExpired Then
                SetUsageDate()
            End If
            Return TrialHasExpired
        End Function

        ''' <summary>
        ''' Returns True when the count of managers in the database has reached or passed the
        ''' licensed maximum, and also when there is no license; with a limit of 5, five or more
        ''' registered managers give True and four give False.
        ''' </summary>
        Public Shared Function IsManagerCountWithinLimit() As Boolean

            If HasLicense Then

                Dim Registered As Integer = ManagerBO.GetAll(Nothing).Manager.Count
                Dim Max As Integer = CurrentLicense.manager_count
                If Registered >= Max Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If

        End Function

        ''' <summary>
        ''' Licensed debtor limit, or 0 when no license is loaded.
        ''' </summary>
        Public Shared ReadOnly Property DeptorCountFromLicenseOnline() As Integer
            Get
                If HasLicense Then
                    Return CurrentLicense.debtors_count
                Else
                    Return 0
                End If
            End Get
        End Property

        ''' <summary>
        ''' Builds one LicenseInfo per stored record whether or not it verifies; a record whose
        ''' verification throws is still listed, marked with IsKeyValid False.
        ''' </summary>
        Public Shared Function GetManagerList(Optional ByVal applyFilter As Boolean = True) As ArrayList
            Dim Res As New ArrayList()
            Dim Mgr As New LicenseStore()
            Try
                Dim record As ManagerRecord
                For Each record In Mgr.Managers
                    Dim verified As Boolean = False
                    Try

                        LicenseCrypto.VerifyLicense(record.DeveloperPackage, record, record.MachineInfoLevel)
                        verified = True
                    Catch
                    End Try
                    Res.Add(New LicenseInfo(record.LastName, record.MiddleName, record.FirstName, record.RegistrarName, record.KeyDate, verified, record.MaxDeptors, record.SupportKeyDate, record.TerminalCount, record.ElrolorNumber, record.ContractNumber))
                Next

                If applyFilter Then
                    ' The handler may return a different list; its result replaces the unfiltered
                    ' one.
                    Res = FilterHandler.Invoke(Res)
                End If

                Return Res
            Finally
                Mgr.Reset()
            End Try
        End Function

        ''' <summary>
        ''' With noSave the record is only built and returned, never checked for duplicates or
        ''' stored.
        ''' </summary>
        Public Shared Function CreateManager(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String, ByVal elrolorNumber As String, Optional ByVal noSave As Boolean = False) As ManagerRecord
            Dim ID As New ManagerRecord()
            ID.LastName = lastName
            ID.FirstName = firstName
            ID.MiddleName = middleName
            ID.ElrolorNumber = elrolorNumber

            If noSave Then
                Return ID
            End If

            Dim fb As New LicenseStore()
            Try

                ' The duplicate check uses RegistrarName of the new record, and the thrown message
                ' names that registrar name as already requested.
                If fb.Managers.ContainsName(ID.RegistrarName) Then
                    Throw New Exception("Запрос на имя " & ID.RegistrarName & " уже существует")
                End If

                fb.Managers.Add(ID)
                fb.Save()
                ' Logged only after a successful Save, so a failed save leaves no log entry.
                log.InfoFormat("Create license: {0} {1} {2}, elrolor number: {3}", ID.LastName, ID.FirstName, ID.MiddleName, ID.ElrolorNumber)
                Return ID
            Finally
                fb.Reset()
            End Try

        End Function

        ''' <summary>
        ''' Looks the record up by registrar name, removes it, logs, then saves; whatever the
        ''' indexer does for an unknown name propagates to the caller.
        ''' </summary>
        Public Shared Sub DeleteManager(ByVal registrarName As String)
            Dim fb As New LicenseStore()
            Try
                Dim managers As ManagerRecordCollection = fb.Managers
                managers.Remove(managers(registrarName))
                log.InfoFormat("Delete license: {0}", registrarName)

                fb.Save()
            Finally
                fb.Reset()
            End Try
        End Sub

        ''' <summary>
        ''' First checks the store by the RegistrarName of a record carrying only the three name
        ''' parts; if the store reports the name as missing, the answer comes from CheckUserDelegate
        ''' instead.
        ''' </summary>
        Public Shared Function ManagerExists(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String) As Boolean
            Dim fb As New LicenseStore()
            Try

                Dim id As New ManagerRecord()
                id.LastName = lastName
                id.FirstName = firstName
                id.MiddleName = middleName
                id = fb.Managers(id.RegistrarName)
                Return id IsNot Nothing

            Catch ex1 As RecordNotFoundException
                Return CheckUserDelegate.Invoke(lastName, middleName, firstName)
            Finally
                fb.Reset()
            End Try

        End Function

        ''' <summary>
        ''' Prefers data from the current license for users accepted by CheckUserDelegate and
        ''' otherwise reads the stored record; any failure on either path falls back to a store
        ''' lookup.
        ''' </summary>
        Public Shared Function GetLicenseInfo(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String) As LicenseInfo
            Dim fb As New LicenseStore()
            Dim X As New ManagerRecord()
            X.LastName = lastName
            X.FirstName = firstName
            X.MiddleName = middleName

            Try

                ' Users accepted here are described by CurrentLicense, not by a stored record, so
                ' the result needs CurrentLicense to be set.
                If CheckUserDelegate.Invoke(lastName, middleName, firstName) Then

                    Dim trialStart As DateTime

                    ' A trial license reuses the trial start as both key date and support date,
                    ' and the ten-argument constructor leaves TerminalCount at 0.
                    If CurrentLicense.trial_date_start <> Nothing Then
                        trialStart = DateTime.Parse(CurrentLicense.trial_date_start)
                        Return New LicenseInfo(lastName, middleName, firstName, lastName & " " & firstName & " " & middleName, trialStart, True, CurrentLicense.debtors_count, trialStart, X.ElrolorNumber, ContractNumber)

                    Else
                        ' A key date in year 2099 matches LicenseInfo.UnlimitedSupportDate, so
                        ' IsTrial is False for this result.
                        Dim unlimitedDate As New DateTime(2099, 10, 1)
                        Dim supportDate As DateTime = DateTime.Parse(CurrentLicense.tech_support)
                        Return New LicenseInfo(lastName, middleName, firstName, lastName & " " & firstName & " " & middleName, unlimitedDate, True, CurrentLicense.debtors_count, supportDate, CurrentLicense.terminal_count, X.ElrolorNumber, ContractNumber)
                    End If

                Else

                    Try
                        ' Rethrows a new RecordNotFoundException; it is caught by the outer
                        ' handler, which repeats the lookup.
                        X = fb.Managers(X.RegistrarName)
                    Catch ex1 As RecordNotFoundException
                        Throw New RecordNotFoundException()
                    End Try

                    If X Is Nothing Then
                        Throw New RecordNotFoundException()
                    End If

                    Return New LicenseInfo(X.LastName, X.MiddleName, X.FirstName, X.RegistrarName, X.KeyDate, True, X.MaxDeptors, X.SupportKeyDate, X.TerminalCount, X.ElrolorNumber, X.ContractNumber)

                End If
            Catch ex As Exception
                ' Any exception above lands here, including a missing CurrentLicense or delegate,
                ' so the method ends either with stored record data or with a fresh
                ' RecordNotFoundException.
                Try
                    X = fb.Managers(X.RegistrarName)
                Catch ex2 As RecordNotFoundException
                    Throw New RecordNotFoundException()
                End Try

                If X Is Nothing Then
                    Throw New RecordNotFoundException()
                End If
                Return New LicenseInfo(X.LastName, X.MiddleName, X.FirstName, X.RegistrarName, X.KeyDate, True, X.MaxDeptors, X.SupportKeyDate, X.TerminalCount, X.ElrolorNumber, X.ContractNumber)
            Finally
                fb.Reset()
            End Try

        End Function

        ''' <summary>
        ''' Finds which stored manager a key belongs to by recomputing a checksum for every date
        ''' from 2010 to 2099 and comparing it with the trimmed key; the registrar name is returned,
        ''' or an empty string when nothing matches.
        ''' </summary>
        Public Shared Function FindRegistrarByKey(ByVal key As String, ByRef supportUpdated As Boolean) As String
            Dim fb As New LicenseStore()

            Try
                ' Set before the search so a caller always gets False unless a support date was
                ' written.
                supportUpdated = False
                Dim mr As ManagerRecord
                For Each mr In fb.Managers

                    ' Each manager costs 90 years with 22 leap days, so 32,872 checksums; years
                    ' run upward, months downward and days upward, and the first match in that
                    ' order wins.
                    For year As Integer = 10 To 99
                        For month As Integer = 12 To 1 Step -1

                            ' DaysInMonth keeps candidate dates real, so the DateTime built from a
                            ' match cannot throw.
                            For day As Integer = 1 To DateTime.DaysInMonth(2000 + year, month)
                                Dim x As String = HashCalculator.ComputeChecksum(day, mr.LastName, mr.FirstName, mr.MiddleName, year, month)
                                If key.Trim().Equals(x) Then

                                    ' Only a record with a developer package and an unlimited key
                                    ' year (2099) has its support date updated; any other match
                                    ' just identifies the registrar.
                                    If (mr.DeveloperPackage Is Nothing) OrElse mr.KeyDate.Year <> LicenseInfo.UnlimitedSupportDate.Year Then

                                        Return mr.RegistrarName
                                    Else
                                        ' The matched date becomes the support expiry and is saved
                                        ' at once, before returning.
                                        mr.SupportKeyDate = New DateTime(2000 + year, month, day)
                                        fb.Save()
                                        supportUpdated = True
                                        Return mr.RegistrarName
                                    End If
                                End If
                            Next
                        Next
                    Next

                Next

                Return String.Empty

            Finally
                fb.Reset()
            End Try
        End Function

        ''' <summary>
        ''' Parses a license text into a chain of responses and applies each one to the stored
        ''' record with the same registrar name, returning a LicenseInfo for each record updated.
        ''' </summary>
        Public Shared Function LoadLicenseInfos(ByVal licenseText As String) As LicenseInfo()
            Dim store As New LicenseStore()
            Try

                Dim cm As LicenseResponse = LicenseCrypto.ParseLicenseWithFallback(licenseText)
                ' Sized for every response in the chain; responses without a matching record take
                ' no slot, so trailing entries stay Nothing.
                Dim Result(cm.ResponseCount - 1) As LicenseInfo
                Dim i As Integer = 0
                While cm IsNot Nothing
                    Dim M As ManagerRecord = store.Managers(cm.RegistrarName)
                    If M IsNot Nothing Then

                        ' Maps the response's machine-info level onto the stored scale: 5 gives 1,
                        ' 6 gives 2, above 8 gives 3, and anything else, such as 7, gives 0.
                        Dim level As Integer = 0
                        If cm.MachineInfoLevel = 5 Then level = 1
                        If cm.MachineInfoLevel = 6 Then level = 2
                        If cm.MachineInfoLevel > 8 Then level = 3

                        ' Verification runs before any field is copied, so a failing response
                        ' throws with its record untouched, and the Save after the loop is never
                        ' reached.
                        LicenseCrypto.VerifyLicense(cm.DeveloperPackage, M, level)
                        M.InitDate = cm.InitDate
                        M.KeyDate = cm.KeyDate
                        M.DeveloperPackage = cm.DeveloperPackage
                        M.MachineInfoLevel = level
                        M.MaxDeptors = cm.MaxDeptors
                        M.TerminalCount = cm.TerminalCount
                        M.SupportKeyDate = cm.SupportKeyDate
                        M.ContractNumber = cm.ContractNumber
                        Result(i) = New LicenseInfo(M.LastName, M.MiddleName, M.FirstName, M.RegistrarName, M.KeyDate, True, cm.MaxDeptors, M.SupportKeyDate, M.TerminalCount, M.ElrolorNumber, M.ContractNumber)
                        With Result(i)
                            ' A database login is created only while the database reports status
                            ' Ok; otherwise Login keeps its empty default.
                            If DB.GetStatusDB() = DB.StatusDB.Ok Then
                                ' The last argument is True only when the response sets a positive
                                ' debtor limit.
                                Result(i).Login = ManagerBO.CreateManagerRecord(.FirstName, .MiddleName, .LastName, .ElrolorNumber, .MaxDeptors > 0).login
                            End If
                        End With

                        i += 1
                    End If
                    cm = cm.Next
                End While

                ' One Save persists every record changed in the loop.
                store.Save()
                Return Result
            Finally
                store.Reset()
            End Try
        End Function

        ''' <summary>
        ''' Updates every stored record whose three name parts all match, not just the first, and
        ''' saves even when none matched.
        ''' </summary>
        Public Shared Sub UpdateElrolorNumber(ByVal firstName As String, ByVal lastName As String, ByVal middleName As String, ByVal elrolorNumber As String)
            Dim Mgr As New LicenseStore()
            Try
                Dim S As ManagerRecord
                For Each S In Mgr.Managers
                    If S IsNot Nothing AndAlso (S.FirstName = firstName And S.LastName = lastName And S.MiddleName = middleName) Then
                        S.ElrolorNumber = elrolorNumber
                    End If

                Next

                Mgr.Save()
            Finally
                Mgr.Reset()
            End Try

        End Sub

        ''' <summary>
        ''' Empties the developer package of the named record and saves; when the lookup yields
        ''' Nothing, nothing is written.
        ''' </summary>
        Public Shared Sub ClearDeveloperPackage(ByVal registrarName As String)
            Dim store As New LicenseStore()

            Try
                Dim mr As ManagerRecord = store.Managers(registrarName)
                If mr IsNot Nothing Then
                    mr.DeveloperPackage = String.Empty
                    store.Save()
                End If
            Finally
                store.Reset()
            End Try

        End Sub

        ''' <summary>
        ''' Reads the usage-date flag, falling back to the current time without storing it when the
        ''' flag is absent.
        ''' </summary>
        Public Shared Function GetUsageDate() As Date
            Dim store As New LicenseStore()
            Try
                Dim UD As DateTime
                If Not store.Flags.ContainsName("__UD__") Then
                    UD = DateTime.Now
                Else
                    UD = store.Flags("__UD__").AsDateTime
                End If
                Return UD
            Finally
                store.Reset()
            End Try
        End Function

        ''' <summary>
        ''' Stamps the usage-date flag with the current time, adding the flag if needed, and saves.
        ''' </summary>
        Public Shared Sub SetUsageDate()
            Dim store As New LicenseStore()
            Try
                If Not store.Flags.ContainsName("__UD__") Then
                    store.Flags.Add(New ConfigItem("__UD__", DateTime.Now))
                Else
                    store.Flags("__UD__").AsDateTime = DateTime.Now
                End If
                store.Save()
            Finally
                store.Reset()
            End Try
        End Sub

        ''' <summary>
        ''' Adds the usage-date flag only when absent, leaving an existing value untouched; Save
        ''' runs in both cases.
        ''' </summary>
        Public Shared Sub EnsureUsageDate()
            Dim store As New LicenseStore()
            Try
                If Not store.Flags.ContainsName("__UD__") Then
                    store.Flags.Add(New ConfigItem("__UD__", DateTime.Now))
                End If
                store.Save()
            Finally
                store.Reset()
            End Try
        End Sub

        ''' <summary>
        ''' Signature for the caller's check that a user with the given name parts exists outside
        ''' the license store.
        ''' </summary>
        Public Delegate Function CheckUserHandler(ByVal lastName As String, ByVal middleName As String, ByVal firstName As String) As Boolean

        ''' <summary>
        ''' Signature for the caller's filter over a list of LicenseInfo objects; the returned list
        ''' is what GetManagerList returns.
        ''' </summary>
        Public Delegate Function FilterManagersHandler(ByVal managers As ArrayList) As ArrayList

    End Class

#Region "----------Interfaces------------"
    ''' <summary>
    ''' Display-side view of one manager's license: names, key and support dates and limits, with
    ''' derived status checks and status texts.
    ''' </summary>
    Public Class LicenseInfo
        Friend LastName As String
        Friend MiddleName As String
        Friend FirstName As String
        Friend RegistrarName As String
        ''' <summary>
        ''' EmptyDate (year 1900) marks a date never set; KeyState and ToString treat a support year
        ''' at or below it as not activated.
        ''' </summary>
        Friend KeyDate As DateTime = EmptyDate
        Friend Login As String = String.Empty
        Friend IsKeyValid As Boolean = False
        Friend MaxDeptors As Integer = 0
        Friend SupportKeyDate As Date = EmptyDate
        Friend TerminalCount As Integer
        Friend ElrolorNumber As String = String.Empty
        Friend ContractNumber As String = String.Empty

        Private Shared log As ILog = LogManager.GetLogger(GetType(LicenseInfo))
        ''' <summary>
        ''' A key date in this year marks a full, non-trial license for IsTrial.
        ''' </summary>
        Friend Shared UnlimitedSupportDate As New Date(2099, 10, 1)
        Friend Shared EmptyDate As New Date(1900, 1, 1)

        Public Sub New(ByVal surname As String, ByVal patronymic As String, ByVal givenName As String, ByVal registrar As String, ByVal keyDt As DateTime, ByVal registered As Boolean, ByVal deptorLimit As Integer, ByVal supportDate As DateTime, ByVal terminals As Integer, ByVal elrolor As String, ByVal contract As String)
            LastName = surname
            MiddleName = patronymic
            FirstName = givenName
            RegistrarName = registrar
            KeyDate = keyDt
            IsKeyValid = registered
            MaxDeptors = deptorLimit
            SupportKeyDate = supportDate
            TerminalCount = terminals
            ElrolorNumber = elrolor
            ContractNumber = contract

        End Sub
        ''' <summary>
        ''' Same as the other constructor but without a terminal count, which stays 0 so no terminal
        ''' text is added.
        ''' </summary>
        Public Sub New(ByVal surname As String, ByVal patronymic As String, ByVal givenName As String, ByVal registrar As String, ByVal keyDt As DateTime, ByVal registered As Boolean, ByVal deptorLimit As Integer, ByVal supportDate As DateTime, ByVal elrolor As String, ByVal contract As String)
            LastName = surname
            MiddleName = patronymic
            FirstName = givenName
            RegistrarName = registrar
            KeyDate = keyDt
            IsKeyValid = registered
            MaxDeptors = deptorLimit
            SupportKeyDate = supportDate
            ElrolorNumber = elrolor
            ContractNumber = contract

        End Sub
#Region "Вычисляемые"
        ''' <summary>
        ''' Any key year before 2099 counts as a trial key.
        ''' </summary>
        Friend ReadOnly Property IsTrial() As Boolean
            Get
                Return KeyDate.Year < UnlimitedSupportDate.Year
            End Get
        End Property
        Friend ReadOnly Property IsExpired() As Boolean
            Get
                ' A trial key stays valid for 45 days after its key date; a key on day 0 is
                ' expired only after day 45 has passed.
                Return IsTrial AndAlso DateTime.Compare(DateTime.Now, KeyDate.AddDays(45)) > 0
            End Get
        End Property
        Friend ReadOnly Property IsSupportExpired() As Boolean
            Get
                ' Also True for a support date never set, since EmptyDate lies in the past;
                ' KeyState and ToString test for EmptyDate before using this.
                Return DateTime.Compare(DateTime.Now, SupportKeyDate) > 0
            End Get
        End Property

#End Region

        ''' <summary>
        ''' Status text built in a fixed order: key state, then debtor limit, then terminal count; a
        ''' key not yet received jumps to the end with no limit text.
        ''' </summary>
        Public ReadOnly Property KeyState() As String
            Get
                Dim kds As String

                If Not IsKeyValid Then
                    kds = String.Format("ожидание ключа")
                    GoTo RFK
                End If

                If IsTrial Then
                    kds = String.Format("ключ регистрации годен до {0:d}", KeyDate.AddDays(45))
                Else
                    If SupportKeyDate.Year <= EmptyDate.Year Then
                        kds = String.Format("зарегистрирован, поддержка не активирована")
                    Else
                        If (IsSupportExpired) Then
                            kds = String.Format("зарегистрирован, поддержка ЗАКОНЧЕНА {0:d}", SupportKeyDate)
                        Else
                            kds = String.Format("зарегистрирован, обновления до {0:d}", SupportKeyDate)
                        End If

                    End If

                End If

                ' A debtor limit of 0 is shown as unlimited, not as zero.
                If MaxDeptors = 0 Then
                    kds += ", число предприятий НЕОГРАНИЧЕНО "
                Else
                    kds += String.Format(", число предприятий {0}", MaxDeptors)
                End If
                If TerminalCount <> 0 Then
                    kds += String.Format(", число одновременно запущеных копий на терминальном сервере {0}", TerminalCount)
                End If


RFK:
                Return kds
            End Get

        End Property
#Region "Другие перегрузки"
        ''' <summary>
        ''' Same status logic as KeyState, prefixed with the registrar name and the key state in
        ''' parentheses; a key not yet received gives just the name and a waiting note.
        ''' </summary>
        Public Overrides Function ToString() As String

            If IsKeyValid Then

                Dim ret As String

                If IsTrial Then
                    ret = String.Format("{0} (ключ регистрации годен до {1:d})", RegistrarName, KeyDate.AddDays(45))
                Else
                    If SupportKeyDate.Year <= EmptyDate.Year Then
                        ret = String.Format("{0} (зарегистрирован, поддержка не активирована)", RegistrarName)
                    Else
                        If (IsSupportExpired) Then
                            ret = String.Format("{0} (зарегистрирован, поддержка ЗАКОНЧЕНА {1:d})", RegistrarName, SupportKeyDate)
                        Else
                            ret = String.Format("{0} (зарегистрирован, обновления до {1:d})", RegistrarName, SupportKeyDate)
                        End If

                    End If
                End If

                If MaxDeptors = 0 Then
                    ret += ", число предприятий НЕОГРАНИЧЕНО "
                Else
                    ret += String.Format(", число предприятий {0}", MaxDeptors)
                End If
                If TerminalCount <> 0 Then
                    ret += String.Format(", число одновременно запущеных копий на терминальном сервере {0}", TerminalCount)
                End If

                Return ret

            Else
                Return String.Format("{0} (ожидание ключа регистрации)", RegistrarName)
            End If

        End Function
#End Region
    End Class

#End Region

    ''' <summary>
    ''' One node of a parsed license response; further responses for other registrars hang off Next.
    ''' </summary>
    Friend Class LicenseResponse
        Friend MachineInfoLevel As Integer = 0
        Friend ResponseFlags As Integer = 0
        Friend RegistrarName As String = String.Empty
        ''' <summary>
        ''' InitDate defaults to today, while key and support dates default to EmptyDate until the
        ''' parser fills them.
        ''' </summary>
        Friend InitDate As DateTime = DateTime.Today
        Friend KeyDate As DateTime = LicenseInfo.EmptyDate
        Friend MaxDeptors As Integer = 0
        Friend TerminalCount As Integer = 0
        Friend DeveloperPackage As String = String.Empty
        Friend [Next] As LicenseResponse = Nothing
        Friend SupportKeyDate As Date = LicenseInfo.EmptyDate
        Friend ContractNumber As String = String.Empty
        ''' <summary>
        ''' Counts this node plus every node reachable through Next, so a chain of three nodes gives
        ''' 3; it never returns less than 1.
        ''' </summary>
        Public ReadOnly Property ResponseCount() As Integer
            Get
                Dim count As Integer = 1
                Dim current As LicenseResponse = Me
                Do While current.Next IsNot Nothing
                    current = current.Next
                    count = count + 1
                Loop

                Return count
            End Get
        End Property
    End Class

End Namespace
