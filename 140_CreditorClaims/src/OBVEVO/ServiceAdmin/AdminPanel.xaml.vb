' Fits the admin panel control to the screen's work area when it loads, and gives the panel's
' buttons their commands. AdminPanelViewModel builds one AdminPanelCommands in its constructor,
' passing itself. Each command wraps one public method of that view model in a RelayCommand and is
' exposed as a read-only ICommand property for binding. Running a command calls the matching
' view-model method, which either acts on the admin state or hands the request to AdminController.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Effects
Imports CreditorClaims

Namespace OBVEVO.ServiceAdmin
Public Partial Class AdminPanel

    ''' <summary>
    ''' Runs only on Loaded, so the height is checked once and later changes to the work area are
    ''' not followed.
    ''' </summary>
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        ' Only shrinks: a panel shorter than the work area keeps its height. For example, a work
        ' area of 1040 and an ActualHeight of 1100 give a Height of 1040 - 37 = 1003.
        If SystemParameters.WorkArea.Height < ActualHeight Then
            Height = SystemParameters.WorkArea.Height - 37
        End If
    End Sub

End Class

''' <summary>
''' Holds one command per panel action, all created once, when the object is constructed.
''' </summary>
Public Class AdminPanelCommands

    ''' <summary>
    ''' Set before Init runs, because every delegate in Init is bound to this view-model instance.
    ''' </summary>
    Private ReadOnly _viewModel As AdminPanelViewModel

    Sub New(viewModel As AdminPanelViewModel)
        _viewModel = viewModel
        ' Must follow the assignment above, since Init reads _viewModel for each AddressOf.
        Init()
    End Sub

    Private Sub Init()
        ' Commands only forward to the view model, so any checks happen there. For example,
        ' OpenFormDbSettings and RunWizardDB show a notice and stop when the registration status
        ' is PureTrial.
        _openAmAssistant = New RelayCommand(AddressOf _viewModel.RunAMA)
        _openFormDbSettings = New RelayCommand(AddressOf _viewModel.OpenFormDbSettings)
        _openFMFolder = New RelayCommand(AddressOf _viewModel.OpenFMFolder)
        _resetDefault = New RelayCommand(AddressOf _viewModel.ResetDefault)
        _runWizardDB = New RelayCommand(AddressOf _viewModel.RunWizardDB)
        _resetMasterDB = New RelayCommand(AddressOf _viewModel.ResetMasterDB)
        ' The target method flips _state.IsMoreUserDB, so running this command twice restores the
        ' list's original visibility.
        _moreUserDB = New RelayCommand(AddressOf _viewModel.MoreUserDB)
        _updateDb = New RelayCommand(AddressOf _viewModel.UpdateDb)
        _moveData = New RelayCommand(AddressOf _viewModel.MoveData)
        _serviceUpdate = New RelayCommand(AddressOf _viewModel.ServiceUpdate)
        ' The target reloads the user list from the state, then sets DbInfo.UsersCount and
        ' DbInfo.UsersInfo from it. UsersCount also rebuilds UsersCountString.
        _refreshUserDB = New RelayCommand(AddressOf _viewModel.RefreshUserDB)
        _openServceCenter = New RelayCommand(AddressOf _viewModel.OpenServceCenter)
        _restoreBackupDB = New RelayCommand(AddressOf _viewModel.RestoreBackupDB)
        _backupDB = New RelayCommand(AddressOf _viewModel.BackupDB)
        _compactDB = New RelayCommand(AddressOf _viewModel.CompactDB)
        _runManagerKeys = New RelayCommand(AddressOf _viewModel.RunManagerKeys)
        _mailToSupport = New RelayCommand(AddressOf _viewModel.MailToSupport)
        _fillDataRsitRu = New RelayCommand(AddressOf _viewModel.FillDataRsitRu)
        _openMaintenanceForm = New RelayCommand(AddressOf _viewModel.OpenMaintenanceForm)
    End Sub

#Region "ICommand"
    ''' <summary>
    ''' Each getter returns the instance made in Init. There are no setters, so a bound control
    ''' keeps the same command for the life of this object.
    ''' </summary>
    Public ReadOnly Property OpenAmAssistant As ICommand
        Get
            Return _openAmAssistant
        End Get
    End Property
    Public ReadOnly Property OpenFormDbSettings() As ICommand
        Get
            Return _openFormDbSettings
        End Get
    End Property
    Public ReadOnly Property OpenFMFolder() As ICommand
        Get
            Return _openFMFolder
        End Get
    End Property
    Public ReadOnly Property ResetDefault As ICommand
        Get
            Return _resetDefault
        End Get
    End Property
    Public ReadOnly Property RunWizardDB() As ICommand
        Get
            Return _runWizardDB
        End Get
    End Property
    Public ReadOnly Property ResetMasterDB() As ICommand
        Get
            Return _resetMasterDB
        End Get
    End Property
    Public ReadOnly Property MoreUserDB() As ICommand
        Get
            Return _moreUserDB
        End Get
    End Property
    Public ReadOnly Property UpdateDb() As ICommand
        Get
            Return _updateDb
        End Get
    End Property
    Public ReadOnly Property MoveData() As ICommand
        Get
            Return _moveData
        End Get
    End Property
    Public ReadOnly Property ServiceUpdate() As ICommand
        Get
            Return _serviceUpdate
        End Get
    End Property
    Public ReadOnly Property RefreshUserDB() As ICommand
        Get
            Return _refreshUserDB
        End Get
    End Property
    Public ReadOnly Property OpenServceCenter() As ICommand
        Get
            Return _openServceCenter
        End Get
    End Property
    Public ReadOnly Property RestoreBackupDB() As ICommand
        Get
            Return _restoreBackupDB
        End Get
    End Property
    Public ReadOnly Property BackupDB() As ICommand
        Get
            Return _backupDB
        End Get
    End Property
    Public ReadOnly Property CompactDB() As ICommand
        Get
            Return _compactDB
        End Get
    End Property
    Public ReadOnly Property RunManagerKeys() As ICommand
        Get
            Return _runManagerKeys
        End Get
    End Property
    Public ReadOnly Property MailToSupport() As ICommand
        Get
            Return _mailToSupport
        End Get
    End Property
    Public ReadOnly Property FillDataRsitRu As ICommand
        Get
            Return _fillDataRsitRu
        End Get
    End Property
    Public ReadOnly Property OpenMaintenanceForm As ICommand
        Get
            Return _openMaintenanceForm
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Assigned only in Init and read only by the ICommand properties above.
    ''' </summary>
    Private _openAmAssistant As RelayCommand
    Private _openFormDbSettings As RelayCommand
    Private _openFMFolder As RelayCommand
    Private _resetDefault As RelayCommand
    Private _runWizardDB As RelayCommand
    Private _resetMasterDB As RelayCommand
    Private _moreUserDB As RelayCommand
    Private _updateDb As RelayCommand
    Private _moveData As RelayCommand
    Private _serviceUpdate As RelayCommand
    Private _refreshUserDB As RelayCommand
    Private _openServceCenter As RelayCommand
    Private _restoreBackupDB As RelayCommand
    Private _backupDB As RelayCommand
    Private _compactDB As RelayCommand
    Private _runManagerKeys As RelayCommand
    Private _mailToSupport As RelayCommand
    Private _fillDataRsitRu As RelayCommand
    Private _openMaintenanceForm As RelayCommand

End Class
End Namespace
