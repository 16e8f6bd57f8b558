' Gives a panel a fixed set of ICommand objects to bind to, each forwarding to one method of the
' view model passed to the constructor. The constructor stores that view model and then calls
' Init, which builds every RelayCommand once. The read-only properties only return those stored
' commands, so the object never changes after construction.
Imports ManagerProcedureForms

Namespace OBVEVO.ServiceAdmin
    Partial Public Class AdminPanelCommands
        ''' <summary>
        ''' Set once from the constructor. Every command below calls a method on this instance.
        ''' </summary>
        Private ReadOnly _viewModel As AdminPanelViewModel

        ''' <summary>
        ''' AdminPanelViewModel passes itself here from its own constructor after checking
        ''' controller and state. The bound methods therefore never see either of those as Nothing.
        ''' </summary>
        Public Sub New(ByVal viewModel As AdminPanelViewModel)
            ' This must stay ahead of Init, because each AddressOf there captures whatever
            ' instance this field holds at that moment.
            _viewModel = viewModel
            ' Init is private and runs only here, so every property below is set before any caller
            ' can read it.
            Init()
        End Sub

        ''' <summary>
        ''' Each command wraps a view-model method that takes no arguments. The trial-version checks
        ''' and the controller calls stay in AdminPanelViewModel, so nothing is decided here.
        ''' </summary>
        Private Sub Init()
            'команды выполняем в AdminPanelViewModel
            _openAmAssistant = New RelayCommand(AddressOf _viewModel.RunAMA)
            ' A delegate made from AddressOf keeps its own reference to the view model. Each
            ' command therefore holds that view model for as long as the command is held. Most
            ' fields pair with the view model method of the same name, but _openAmAssistant on the
            ' line above runs RunAMA.
            _openFormDbSettings = New RelayCommand(AddressOf _viewModel.OpenFormDbSettings)
            _openFMFolder = New RelayCommand(AddressOf _viewModel.OpenFMFolder)
            _resetDefault = New RelayCommand(AddressOf _viewModel.ResetDefault)
            _runWizardDB = New RelayCommand(AddressOf _viewModel.RunWizardDB)
            _resetMasterDB = New RelayCommand(AddressOf _viewModel.ResetMasterDB)
            _moreUserDB = New RelayCommand(AddressOf _viewModel.MoreUserDB)
            _updateDb = New RelayCommand(AddressOf _viewModel.UpdateDb)
            _moveData = New RelayCommand(AddressOf _viewModel.MoveData)
            _serviceUpdate = New RelayCommand(AddressOf _viewModel.ServiceUpdate)
            _refreshUserDB = New RelayCommand(AddressOf _viewModel.RefreshUserDB)
            ' OpenServceCenter is spelled the same way on the field, the view model method and the
            ' property, so keep the three in step if any is renamed.
            _openServceCenter = New RelayCommand(AddressOf _viewModel.OpenServceCenter)
            _restoreBackupDB = New RelayCommand(AddressOf _viewModel.RestoreBackupDB)
            _backupDB = New RelayCommand(AddressOf _viewModel.BackupDB)
            _compactDB = New RelayCommand(AddressOf _viewModel.CompactDB)
            _runManagerKeys = New RelayCommand(AddressOf _viewModel.RunManagerKeys)
            _mailToSupport = New RelayCommand(AddressOf _viewModel.MailToSupport)
            _fillDataRsitRu = New RelayCommand(AddressOf _viewModel.FillDataRsitRu)
            _openMaintenanceForm = New RelayCommand(AddressOf _viewModel.OpenMaintenanceForm)
        End Sub

        ''' <summary>
        ''' Commands are built once in Init. These properties have no setter and raise no
        ''' PropertyChanged, so a binding reads each one once.
        ''' </summary>
        Public ReadOnly Property OpenAmAssistant As System.Windows.Input.ICommand
            Get
                ' Returns the command bound to RunAMA, not a method named OpenAmAssistant.
                Return _openAmAssistant
            End Get
        End Property
        ''' <summary>
        ''' Each getter below returns the same instance on every read, so a command bound to several
        ''' controls is shared between them.
        ''' </summary>
        Public ReadOnly Property OpenFormDbSettings As System.Windows.Input.ICommand
            Get
                Return _openFormDbSettings
            End Get
        End Property
        Public ReadOnly Property OpenFMFolder As System.Windows.Input.ICommand
            Get
                Return _openFMFolder
            End Get
        End Property
        Public ReadOnly Property ResetDefault As System.Windows.Input.ICommand
            Get
                Return _resetDefault
            End Get
        End Property
        Public ReadOnly Property RunWizardDB As System.Windows.Input.ICommand
            Get
                Return _runWizardDB
            End Get
        End Property
        Public ReadOnly Property ResetMasterDB As System.Windows.Input.ICommand
            Get
                Return _resetMasterDB
            End Get
        End Property
        Public ReadOnly Property MoreUserDB As System.Windows.Input.ICommand
            Get
                Return _moreUserDB
            End Get
        End Property
        Public ReadOnly Property UpdateDb As System.Windows.Input.ICommand
            Get
                Return _updateDb
            End Get
        End Property
        Public ReadOnly Property MoveData As System.Windows.Input.ICommand
            Get
                Return _moveData
            End Get
        End Property
        Public ReadOnly Property ServiceUpdate As System.Windows.Input.ICommand
            Get
                Return _serviceUpdate
            End Get
        End Property
        Public ReadOnly Property RefreshUserDB As System.Windows.Input.ICommand
            Get
                Return _refreshUserDB
            End Get
        End Property
        ''' <summary>
        ''' Bindings find this property by its name as a string, so a rename has to be repeated
        ''' wherever the panel binds to it.
        ''' </summary>
        Public ReadOnly Property OpenServceCenter As System.Windows.Input.ICommand
            Get
                Return _openServceCenter
            End Get
        End Property
        Public ReadOnly Property RestoreBackupDB As System.Windows.Input.ICommand
            Get
                Return _restoreBackupDB
            End Get
        End Property
        Public ReadOnly Property BackupDB As System.Windows.Input.ICommand
            Get
                Return _backupDB
            End Get
        End Property
        Public ReadOnly Property CompactDB As System.Windows.Input.ICommand
            Get
                Return _compactDB
            End Get
        End Property
        Public ReadOnly Property RunManagerKeys As System.Windows.Input.ICommand
            Get
                Return _runManagerKeys
            End Get
        End Property
        Public ReadOnly Property MailToSupport As System.Windows.Input.ICommand
            Get
                Return _mailToSupport
            End Get
        End Property

        ''' <summary>
        ''' This command forwards to FillDataRsitRu. Like the others, it passes no parameter and
        ''' makes no check of its own before the call.
        ''' </summary>
        Public ReadOnly Property FillDataRsitRu As System.Windows.Input.ICommand
            Get
                Return _fillDataRsitRu
            End Get
        End Property

        ''' <summary>
        ''' The last command built in Init. A new command needs its own field, a line in Init and a
        ''' getter like this one.
        ''' </summary>
        Public ReadOnly Property OpenMaintenanceForm As System.Windows.Input.ICommand
            Get
                Return _openMaintenanceForm
            End Get
        End Property

    End Class
End Namespace
