' AuctionContentView hosts the bidding HTML page in a WinForms WebBrowser and registers itself as
' that page's script object, so page script calls the public members below. Loading shows and
' navigates the browser only when the debtor, managed-procedure and procedure ids in AMAState are
' all set, and then records a statistic event. The script-facing methods pass their arguments,
' mostly with AMAState.ManProcId, to the AuctionController singleton, which does the saving,
' loading, export and messaging. The permission check allows everything outside enterprise mode.
Imports System.Windows.Forms

Imports Interop.Datamart

Imports log4net

Imports MIRENOR.API

Imports GARTARO.UserPermission
Imports OBVEVO.Common
Imports OBVEVO.Data.BO
Imports OBVEVO.UIBase
Imports OBVEVO.WebForms
Imports OBVEVO.WebForms.Helpers
Imports OBVEVO.WebForms.Interfaces

Namespace CreditorClaims
''' <summary>
''' Holds only a string constant and cannot be inherited.
''' </summary>
Public NotInheritable Class FillFromOldConstants
    Public Const FillFromOld = "FillFromOld"

End Class

''' <summary>
''' WebBrowser.ObjectForScripting needs a COM-visible object, so without this attribute the page
''' script could not reach this class's members.
''' </summary>
<Runtime.InteropServices.ComVisible(True)>
Public Class AuctionContentView
    Inherits BrowserContentView
    Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal
    Implements OBVEVO.WebForms.IUserPermissionChecker

    Protected Overrides Property _log As ILog = LogManager.GetLogger(GetType(AuctionContentView))
    Dim channel As New WebBrowser

    Public Sub New()
        IsShowInstruction = True
    End Sub

    Public Overrides Sub LoadView(isPrintEnvelope As Boolean)
        ' The script object is assigned before Navigate so that script running on page load can
        ' already call back into this view.
        Me._browser.ObjectForScripting = Me 'Привязка объекта для взаимодействия
        channel.ObjectForScripting = Me
        ' All three ids must be non-empty; for example, with ProcedureID empty the browser is
        ' hidden, nothing is loaded and no statistic is sent.
        If AMAState.DebtorID <> Guid.Empty AndAlso AMAState.ManProcId <> Guid.Empty AndAlso AMAState.ProcedureID <> Guid.Empty Then
            Me._browser.Visible = True
            Me._browser.Navigate(PathHelper.BiddingHtmlPath)
            CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.OpenOldAuction, Nothing)
            InitToolbar()


        Else
            Me._browser.Visible = False
        End If
    End Sub

    Public Overrides Property Controller As IController
        Get
            ' The getter ignores whatever the setter stored and always returns the
            ' AuctionController singleton, so assigning Controller does not change what this view
            ' uses.
            Return CreditorClaims.AuctionController.AuctionControllerInstance
        End Get
        Set(value As IController)
            MyBase.Controller = value
        End Set
    End Property

    Private ReadOnly Property AuctionController As AuctionController
        Get
            ' The IController is implicitly narrowed to AuctionController; this works because the
            ' getter returns the AuctionController singleton.
            Return Controller
        End Get
    End Property

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            ' A new state object is built on each read.
            Return New AuctionViewState(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            ' CType throws InvalidCastException if State holds anything other than an
            ' AuctionViewState.
            Return CType(State, AuctionViewState)
        End Get
    End Property

    Public Overrides Function GetViewName() As String
        Return "SAuction"
    End Function

    Public Overrides Sub SaveToAMA(obj As String)
        AuctionController.SaveBiddings(obj)
    End Sub


    Public Overrides Function GetViewContent() As String

        ' The controller call runs for its effect; its result is not returned, and this method
        ' gives back an empty string.
        AuctionController.GetAuctionJson()
        Return ""
    End Function

    Public Function AskAboutNewAuction() As Boolean? Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.AskAboutNewAuction

        ' A nullable answer of Nothing is treated as False by If, so only an explicit True
        ' switches to the new auction section; the raw answer, Nothing included, is still returned
        ' to the script.
        Dim resultAsk = CreditorClaims.AuctionController.ShowOldSectionNotice()
        If (resultAsk) Then
            CType(AMABaseController.Instance, MainController).ShowAuction2Section()
        End If
        Return resultAsk
    End Function

    Public Function GetBiddingOldDisable() As Boolean Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.GetBiddingOldDisable
        Return GARTARO.Settings.CommonSettings.AMASettings.BiddingOldDisable
    End Function

#Region "BiddingJS"

    Public Sub global_external_AMA_SaveBiddings(args As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.global_external_AMA_SaveBiddings
        AuctionController.SaveBiddings(args)
    End Sub

    Public Function global_external_AMA_LoadBiddings() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.global_external_AMA_LoadBiddings

        ' The managed-procedure id is passed as a string here, while the two methods below pass
        ' the Guid itself.
        Dim content = AuctionController.LoadAuctionJson(AMAState.ManProcId.ToString)
        Return content
    End Function

    'Загружаем торгуемое имущество должника
    Public Function global_external_AMA_GetKMObjects() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.global_external_AMA_GetKMObjects
        Dim content = AuctionController.GetKmObject(AMAState.ManProcId)
        Return content
    End Function

    Public Function global_external_AMA_GetProcedureData() As String Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.global_external_AMA_GetProcedureData
        Dim content = AuctionController.GetProcedureData(AMAState.ManProcId)
        Return content
    End Function

    Public Sub openBiddingProposalToWord(content As String, tag As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.openBiddingProposalToWord
        AuctionController.ExportDocument(content, tag, AMAState.ManProcId, AMAState.DebtorID)

    End Sub

    Public Sub ajax(options As Object) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.ajax
        Dim ajaxHelper As New OBVEVO.SharpUtils.AuctionAjaxHelper(Me._browser, options)
    End Sub

    Public Sub messageToEfrsb(messageJson As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.messageToEfrsb
        AuctionController.SendTradeMessage(messageJson)

    End Sub

    Public Sub deleteLot(obj As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.deleteLot
        AuctionController.RemoveLot(obj)
    End Sub

    Public Sub OnCreateNewAuction() Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.OnCreateNewAuction
        CType(AMABaseController.Instance, MainController).DoSendStatisticToDatamart(DMStatisticSections.SMS_Create_Auction, Nothing)
    End Sub

    Public Sub OpenUrl(url As String) Implements OBVEVO.WebForms.Interfaces.BrowsersExternal.Auction.IAuctionExternal.OpenUrl
        ' Only absolute http or https URLs are launched; null, empty or any other scheme is
        ' ignored without error.
        If (Not String.IsNullOrEmpty(url)) Then
            If (url.StartsWith("https://") OrElse url.StartsWith("http://")) Then
                Process.Start(url)
            End If
        End If
    End Sub

#End Region


    Public Function IsOperationAvailable(authorName As String) As Boolean Implements IUserPermissionChecker.IsOperationAvailable
        ' Outside enterprise mode every operation is allowed, whatever the name.
        If (Not Common.g_IsEnterprise) Then
            Return True
        End If
        Return PermissionChecker.IsOperationAvailable(WorkspaceState.CurrentUser, AMAState.ProjectGroup, authorName)
    End Function
End Class
End Namespace
