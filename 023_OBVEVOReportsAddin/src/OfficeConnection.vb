' Runs a Word COM add-in. OfficeConnection receives the IDTExtensibility2 callbacks, sets up
' logging and the shared PluginConfig, and wraps Word in a PluginWord built with the
' WordController type. It also offers registry helpers to check, re-activate and remove the
' add-in. On connection the order is logger, then PluginConfig, then PluginWord.Init, and toolbar
' events are wired only later, in OnStartupComplete. WordController builds the tree of toolbar
' actions and menus, and its DoCommand turns a clicked command string into a merge-field insert, a
' validation, a bookmark or a field-shading change.
Imports System.IO
Imports System.Drawing
Imports System.Xml
Imports OBVEVO.Reports.CS.ReportLib.OfficeAddin
Imports log4net
Imports log4net.Config
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Imports System.Reflection


''' <summary>
''' Holds resource names of toolbar images, and its type is what Configure stores as AddinType.
''' </summary>
Public Class IconList
    ''' <summary>
    ''' These are resource file names, not display text. AMALogo is the icon given to the logo
    ''' toolbar action.
    ''' </summary>
    Public Const AMALogo As String = "logo.bmp"
    Public Const Check As String = "check.bmp"

    ''' <summary>
    ''' Created lazily on the first read of TheInstance and then reused.
    ''' </summary>
    Private Shared m_Inst As IconList = Nothing

    Public Shared ReadOnly Property TheInstance() As IconList
        Get
            If m_Inst Is Nothing Then
                m_Inst = New IconList()
            End If
            Return m_Inst
        End Get
    End Property

    ''' <summary>
    ''' Takes a fresh instance only to get IconList's type, which ImageHelper receives together with
    ''' the resource name.
    ''' </summary>
    Public Shared Function LoadIcon(ByVal iconName As String) As Image
        Dim ic As IconList = New IconList()
        Return ImageHelper.LoadImageFromResurce(ic.GetType(), iconName)
    End Function

End Class


<Guid("D0E84F9B-DD04-42EF-9DE7-AA7FAC891140"), ProgId("AMAOfficeAddin.OfficeConnection")>
Public Class OfficeConnection
    Implements Extensibility.IDTExtensibility2

    ''' <summary>
    ''' A named log4net logger shared by the whole class; it writes nowhere useful until InitLogger
    ''' has configured log4net.
    ''' </summary>
    Public Shared Log As ILog = log4net.LogManager.GetLogger("AMAOfficeAddin.OfficeConnection")
    ''' <summary>
    ''' The host object passed to OnConnection; it is kept typed as Object and cast to
    ''' Word.Application only when the plugin is built.
    ''' </summary>
    Private m_Application As Object = Nothing
    Private m_WordPlugin As PluginWord = Nothing

    ''' <summary>An error of the registry or Word work, which is also logged.</summary>
    Public Event ErrorOccured(ByVal message As String, ByVal ex As Exception)

    Public Sub OnAddInsUpdate(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnAddInsUpdate
    End Sub

    Public Sub OnBeginShutdown(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnBeginShutdown
    End Sub

    ''' <summary>
    ''' InitLogger and Configure run outside the Try, so a failure in either reaches the host. Only
    ''' plugin creation and Init failures are logged and swallowed, which leaves m_WordPlugin as
    ''' Nothing.
    ''' </summary>
    Public Sub OnConnection(ByVal Application As Object, ByVal ConnectMode As Extensibility.ext_ConnectMode, ByVal AddInInst As Object, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnConnection
        InitLogger()
        ' Fills the shared PluginConfig before PluginWord is created and initialised, so those
        ' values are already in place when it runs.
        Configure()
        Try
            m_Application = Application
            ' The WordController type is passed rather than an instance; the plugin is given the
            ' Word application separately.
            m_WordPlugin = New PluginWord(CType(m_Application, Word.Application), GetType(WordController))
            m_WordPlugin.Init()
        Catch ex As Exception
            Log.Error(ex.Message, ex)
        End Try
    End Sub

    Public Sub OnDisconnection(ByVal RemoveMode As Extensibility.ext_DisconnectMode, ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnDisconnection
    End Sub

    Public Sub OnStartupComplete(ByRef custom As System.Array) Implements Extensibility.IDTExtensibility2.OnStartupComplete
        ' If OnConnection caught an error, m_WordPlugin may still be Nothing here, and
        ' events are then not set.
        If Me.m_WordPlugin IsNot Nothing Then
            Me.m_WordPlugin.SetEvents()
        End If
    End Sub

    ''' <summary>
    ''' Only the existence of the key is checked; its LoadBehavior and other values are ignored. The
    ''' opened key is closed before returning True.
    ''' </summary>
    Public Function IsInstalled() As Boolean
        Dim hKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Word\Addins\AMAOfficeAddIn.OfficeConnection", True)
        If hKey Is Nothing Then
            Return False
        End If
        hKey.Close()
        Return True
    End Function

    ''' <summary>
    ''' With IsDeleteKey the key is removed first, so the code below always recreates it as new. A
    ''' failed delete is logged and raised, and the method carries on with the existing key.
    ''' </summary>
    Public Sub RestorePluginSettings(ByVal IsDeleteKey As Boolean)
        Try
            If IsDeleteKey Then
                Registry.CurrentUser.DeleteSubKey("Software\Microsoft\Office\Word\Addins\AMAOfficeAddIn.OfficeConnection", False)
            End If
        Catch ex As Exception
            Log.Error("Ошибка при попытке переактивировать надстройку MS Word", ex)
            RaiseEvent ErrorOccured("Ошибка при попытке переактивировать надстройку MS Word", ex)
        End Try

        Dim hKey1 As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Office\Word\Addins\AMAOfficeAddIn.OfficeConnection", True)
        If hKey1 Is Nothing Then
            ' A new key is given LoadBehavior 16, which leads to the Word start-and-quit step
            ' below.
            hKey1 = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Office\Word\Addins\AMAOfficeAddIn.OfficeConnection")
            hKey1.SetValue("FriendlyName", "Помощник Арбитражного Управляющего")
            hKey1.SetValue("LoadBehavior", 16)
        Else
            ' A missing LoadBehavior converts to 0, which is not 16, so it is written as 9. For
            ' example, an existing key with 3 becomes 9 and Word is not started, while an existing
            ' 16 is kept and Word is started.
            If CType(hKey1.GetValue("LoadBehavior"), Integer) <> 16 Then
                hKey1.SetValue("LoadBehavior", 9)
            End If
        End If

        If CType(hKey1.GetValue("LoadBehavior"), Integer) = 16 Then
            Try
                ' Starts and quits a separate Word instance once while LoadBehavior is 16, giving
                ' Word a chance to load the add-in. ReleaseComObject drops the interop reference
                ' so that instance can exit.
                Dim app As New Word.ApplicationClass()
                app.Quit(True)
                Marshal.ReleaseComObject(app)
                app = Nothing
            Catch ex As Exception
                Log.Error("Ошибка при попытке активировать надстройку MS Word", ex)
                RaiseEvent ErrorOccured("Ошибка при попытке активировать надстройку MS Word", ex)
            End Try
        End If
        hKey1.Close()
    End Sub

    ''' <summary>
    ''' Configure runs first because this path does not go through OnConnection. The shared
    ''' PluginConfig must hold the bar name and key before the toolbar is deleted.
    ''' </summary>
    Public Sub Unregister()
        Configure()
        Dim wordApp As Word.ApplicationClass = Nothing
        Try
            wordApp = New Word.ApplicationClass()
            Dim pluginTxBupWord As PluginWord = New PluginWord(wordApp, GetType(WordController))
            pluginTxBupWord.DeleteBar()
        Catch ex As Exception
            Log.Error("Error in delete AMA bar", ex)
            RaiseEvent ErrorOccured("Error in delete AMA bar", ex)
        Finally
            If wordApp IsNot Nothing Then
                Try
                    wordApp.Quit(True)
                    Marshal.ReleaseComObject(wordApp)
                    wordApp = Nothing
                Catch ex As Exception
                    Log.Error("Error in save changes", ex)
                    RaiseEvent ErrorOccured("Error in save changes", ex)
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes fixed values into the shared PluginConfig singleton. Calling it more than once just
    ''' rewrites the same values.
    ''' </summary>
    Private Shared Sub Configure()
        PluginConfig.TheInstance.AppPrefix = "LORDATEC"
        PluginConfig.TheInstance.AddinType = IconList.TheInstance.GetType()
        PluginConfig.TheInstance.AddinName = "AMAOfficeAddin"
        PluginConfig.TheInstance.BarKey = "AMA"
        PluginConfig.TheInstance.BarName = "Параметры документов AMA"
    End Sub

    ''' <summary>
    ''' Loads the embedded LogConfig.xml and rewrites the first appender's file path to sit under
    ''' ApplicationData. For example, "logs\a.log" becomes "&lt;ApplicationData&gt;\logs\a.log"; an
    ''' already rooted value is kept, since Path.Combine returns it unchanged.
    ''' </summary>
    Private Sub InitLogger()
        Dim xml As XmlDocument = New XmlDocument
        xml.Load(Me.GetType().Assembly.GetManifestResourceStream(Me.GetType(), "LogConfig.xml"))
        Dim att As XmlAttribute = CType(xml.SelectSingleNode("configuration/log4net/appender/file/@value"), XmlAttribute)
        If att IsNot Nothing Then
            att.Value = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), att.Value)
        End If
        ' XmlConfigurator is given a FileInfo here, so the edited XML is saved to a temp file,
        ' read, and then deleted.
        Dim configPath As String = Path.GetTempFileName()
        xml.Save(configPath)
        XmlConfigurator.Configure(New FileInfo(configPath))
        File.Delete(configPath)
        Log.Info("Started")
    End Sub

End Class

''' <summary>
''' Defines the add-in's commands, builds its toolbar action tree, and executes clicked commands
''' against the Word instance held by the base class.
''' </summary>
Public Class WordController : Inherits BaseWordController
    ''' <summary>
    ''' Command strings double as action identifiers. Prefixed strings name merge fields, and the
    ''' three Group.FieldShading values must match the literals in DoCommand and SetFieldShading.
    ''' </summary>
    Public Class Commands
        Public Const AppPrefix As String = "LORDATEC"
        Public Const AppPrefixFile As String = "ШАБЛОН"

        Public Const Empty As String = "Empty"
        Public Const AMALogo As String = "AMALogo"

        Public Const FieldUtils As String = "FieldUtils"

        Public Const FieldShading As String = "FieldShading"
        Public Const Validate As String = "Validate"
        Public Const ClearStyleField As String = "ClearStyleField"
        Public Const AddBookMark As String = "AddBookMark"
        Public Const AddBookMarkAgendaVariants As String = "AddBookMarkAgendaVariants"

        Public Const Contacts As String = "Contacts"

        Public Const FieldShadingPrefix As String = "FieldShading."
        Public Const Always As String = "Group.FieldShading.Всегда"
        Public Const Never As String = "Group.FieldShading.Никогда"
        Public Const WhenSelected As String = "Group.FieldShading.При выделении"
    End Class

    ''' <summary>
    ''' Shared Action objects. Their SubActions are filled in the WordController constructor, not
    ''' here.
    ''' </summary>
    Public Class Actions
        Public Shared AMALogo As Action = New Action("", Commands.AMALogo, False, True, ActionTypes.Icon, IconList.AMALogo)
        Public Shared FieldUtils As Action = New Action("Сервис", Commands.FieldUtils, False, True, ActionTypes.Menu)

        Public Shared FieldShading As Action = New Action("Затенение параметров", Commands.FieldShading, False, False, ActionTypes.Menu)
        Public Shared Always As Action = New Action("Всегда", Commands.Always, False, False, ActionTypes.Checked)
        Public Shared Never As Action = New Action("Никогда", Commands.Never, False, False, ActionTypes.Checked)
        Public Shared WhenSelected As Action = New Action("При выделении", Commands.WhenSelected, False, False, ActionTypes.Checked)
        Public Shared Validate As Action = New Action("Проверить параметры", Commands.Validate)
        Public Shared ClearStyleField As Action = New Action("Убрать подсветку параметров", Commands.ClearStyleField)
        Public Shared AddBookMark As Action = New Action("Вставить параметр 'ТЕЛО_ДОКУМЕНТА'", Commands.AddBookMark)

    End Class
    ''' <summary>
    ''' One list is passed to every Activator and returned by ValidFields, so all of them refer to
    ''' the same collection.
    ''' </summary>
    Dim VFields As ArrayList = New ArrayList()

    Public Sub New(ByVal wordApplication As Word.Application)
        MyBase.New(wordApplication)
        ' Marks the normal template as unchanged and turns off Word alerts before any toolbar
        ' work.
        wordApplication.NormalTemplate.Saved = True
        wordApplication.DisplayAlerts = Word.WdAlertLevel.wdAlertsNone
        ToolBarActions = New ArrayList()
        ToolBarActions.Add(Actions.AMALogo)

        ' Nesting gives Service > Field Shading > three checked options, with Validate,
        ' ClearStyleField and AddBookMark beside the shading submenu.
        Actions.FieldShading.SubActions.Add(Actions.Always)
        Actions.FieldShading.SubActions.Add(Actions.Never)
        Actions.FieldShading.SubActions.Add(Actions.WhenSelected)

        Actions.FieldUtils.SubActions.Add(Actions.FieldShading)
        Actions.FieldUtils.SubActions.Add(Actions.Validate)
        Actions.FieldUtils.SubActions.Add(Actions.ClearStyleField)
        Actions.FieldUtils.SubActions.Add(Actions.AddBookMark)
        ToolBarActions.Add(Actions.FieldUtils)


        ToolBarActions.Add(Action.Activator(GetType(EDocumentInfo), Commands.AppPrefix, VFields))
        ToolBarActions.Add(Action.Activator(GetType(EManager), Commands.AppPrefix, VFields))
        ToolBarActions.Add(Action.Activator(GetType(EDeptor), Commands.AppPrefix, VFields))
        ToolBarActions.Add(Action.Activator(GetType(EPhysical), Commands.AppPrefix, VFields))
        ToolBarActions.Add(Action.Activator(GetType(EProcedure), Commands.AppPrefix, VFields))
        ToolBarActions.Add(Action.Activator(GetType(EAssembly), Commands.AppPrefix, VFields))


        ' Contact-type activators are grouped under one menu instead of sitting directly on the
        ' toolbar.
        Dim contacts As Action = New Action("Контрагенты", Commands.Contacts, False, False, ActionTypes.Menu)
        contacts.SubActions.Add(Action.Activator(GetType(ETax), Commands.AppPrefix, VFields))
        contacts.SubActions.Add(Action.Activator(GetType(ECourt), Commands.AppPrefix, VFields))
        contacts.SubActions.Add(Action.Activator(GetType(EBank), Commands.AppPrefix, VFields))
        contacts.SubActions.Add(Action.Activator(GetType(ENewsPaper), Commands.AppPrefix, VFields))
        contacts.SubActions.Add(Action.Activator(GetType(EOrganization), Commands.AppPrefix, VFields))
        contacts.SubActions.Add(Action.Activator(GetType(EOther), Commands.AppPrefix, VFields))
        contacts.SubActions.Add(Action.Activator(GetType(ECommissioner), Commands.AppPrefix, VFields))
        contacts.SubActions.Add(Action.Activator(GetType(ESelfControl), Commands.AppPrefix, VFields))
        contacts.SubActions.Add(Action.Activator(GetType(ECreditor), Commands.AppPrefix, VFields))
        contacts.SubActions.Add(Action.Activator(GetType(EDebitor), Commands.AppPrefix, VFields))
        contacts.SubActions.Add(Action.Activator(GetType(EDefendant), Commands.AppPrefix, VFields))
        ToolBarActions.Add(contacts)

        ToolBarActions.Add(Action.Activator(GetType(EAccountTransaction), Commands.AppPrefix, VFields))
        ToolBarActions.Add(Action.Activator(GetType(EMailOut), Commands.AppPrefix, VFields))
    End Sub

    ''' <summary>
    ''' The command is handled in two stages. First, a string containing AddBookMarkAgendaVariants
    ''' inserts the fixed agenda merge field, or else a string starting with AppPrefix is inserted
    ''' as a merge field named by itself. The Select then matches the exact menu commands.
    ''' </summary>
    Public Overrides Sub DoCommand(ByVal command As String)
        If (command.IndexOf(Commands.AddBookMarkAgendaVariants) <> -1) Then
            MyBase.InsertMergeField("LORDATEC.Собрание.Вопрос.Варианты_решения", "ШАБЛОН \forms\agenda_variants.xslt")
        ElseIf command.StartsWith(Commands.AppPrefix) Then
            MyBase.InsertMergeField(command)
        End If
        Select Case command
            Case Commands.Validate
                ValidateFields()
            Case Commands.ClearStyleField
                ClearMarkFields(_word.ActiveDocument)
            Case Commands.AddBookMark
                InsertUniqueBookMarkField("BODY", "ТЕЛО_ДОКУМЕНТА")
            ' For example, the Never command neither contains AddBookMarkAgendaVariants nor starts
            ' with AppPrefix, so it reaches this case and turns shading and bookmarks off.
            Case "Group.FieldShading.Всегда", "Group.FieldShading.Никогда", "Group.FieldShading.При выделении"
                SetFieldShading(command)
            Case Commands.AMALogo
                DoAMA()
        End Select
    End Sub

    Protected Overrides Function ValidFields() As System.Collections.ArrayList
        Return VFields
    End Function

    ''' <summary>
    ''' Bookmarks are shown for Always and WhenSelected and hidden only for Never. Unknown commands
    ''' change nothing.
    ''' </summary>
    Protected Sub SetFieldShading(ByVal command As String)
        Select Case command
            Case "Group.FieldShading.Всегда"
                _word.ActiveWindow.View.FieldShading = Word.WdFieldShading.wdFieldShadingAlways
                _word.ActiveWindow.View.ShowBookmarks = True

            Case "Group.FieldShading.Никогда"
                _word.ActiveWindow.View.FieldShading = Word.WdFieldShading.wdFieldShadingNever
                _word.ActiveWindow.View.ShowBookmarks = False

            Case "Group.FieldShading.При выделении"
                _word.ActiveWindow.View.FieldShading = Word.WdFieldShading.wdFieldShadingWhenSelected
                _word.ActiveWindow.View.ShowBookmarks = True
        End Select
    End Sub

    ''' <summary>
    ''' Ticks the menu option that matches the active window's current field shading. Any other
    ''' shading value leaves the ticks as they are.
    ''' </summary>
    Public Overrides Sub Loading()
        Select Case _word.ActiveWindow.View.FieldShading
            Case Word.WdFieldShading.wdFieldShadingAlways
                MyBase.UpdateChecked(Commands.Always)

            Case Word.WdFieldShading.wdFieldShadingNever
                MyBase.UpdateChecked(Commands.Never)

            Case Word.WdFieldShading.wdFieldShadingWhenSelected
                MyBase.UpdateChecked(Commands.WhenSelected)
        End Select

    End Sub

    Public Sub DoAMA()
        ' Process.Start hands the address to the shell, which opens it with the default handler.
        System.Diagnostics.Process.Start("http:\\www.vendor.example")
    End Sub
End Class
