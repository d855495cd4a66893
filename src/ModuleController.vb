' Runs this module's controller: on start it registers the entity translators for the
' ChangeFoodRule and participant-profile entities, then shows the ChangeFoodRule view whenever the
' nodeChangeFoodRule event is published. Registration reads the staff ID, session ID and user
' names from the login service once and hands them to each translator, so translations use the
' values current at module load. AddServices runs before any view is added, so the translators are
' in place when views start converting entities.
#Region " Imports "

Imports Microsoft.Practices.ObjectBuilder
Imports Microsoft.Practices.CompositeUI
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.Infrastructure.Interface
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports Infrastructure.Control
Imports TALMEBEX.LoginController.Interface.Services
#End Region

Public Class ModuleController
    Inherits WorkItemController

#Region " Public Methods "

    Public Overrides Sub Run()
        ' Add global services.
        AddServices()

        ' Extend the menus and toolstrips.
        ExtendMenu()
        ExtendToolStrip()

        ' Add any initial views.
        AddViews()
    End Sub
#End Region

#Region " Private Methods "

    Private Sub AddServices()
        RegisterEntityTranslators()
    End Sub

    Private Sub ExtendMenu()

    End Sub

    Private Sub ExtendToolStrip()
    End Sub

    Private Sub AddViews()

    End Sub
#End Region

#Region " Event Handlers "

    ''' <summary>
    ''' Delivered on the user-interface thread because the handler creates and shows a view in the
    ''' MainWorkspace.
    ''' </summary>
    <EventSubscription("nodeChangeFoodRule", Thread:=ThreadOption.UserInterface)> _
    Public Sub OnShowChangeFoodRule(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim view As ChangeFoodRuleView = ShowViewInWorkspace(Of ChangeFoodRuleView)("MainWorkspace")

        'Remove view, because remove view causes following issue:
        'In the "ChangeFoodRuleView", focus is set by MyBase.Activate() in OnGotFocus()
        'so it will trigger OnDeactivate() and OnClosing()

        WorkItem.SmartParts.Remove(view)
    End Sub


#End Region

#Region "Register Entity Translators"
    ''' <summary>
    ''' Get with True throws when the service is missing, so the login and translator services must
    ''' already be in the work item; dataset translators receive only the session ID, while entity
    ''' translators receive the staff ID and the user names.
    ''' </summary>
    Private Sub RegisterEntityTranslators()
        Dim loginService As ILoginService
        Dim stfpId As Guid
        Dim sessionId As Guid
        Dim userNames As System.Collections.Generic.Dictionary(Of Guid, String)
        Dim entityTranslatorService As IEntityTranslatorService

        'set stfp Id
        loginService = WorkItem.Services.Get(Of ILoginService)(True)
        stfpId = loginService.GetStfpID()
        sessionId = loginService.GetSessionID()

        userNames = loginService.GetUserNames()

        entityTranslatorService = WorkItem.Services.Get(Of IEntityTranslatorService)(True)

        entityTranslatorService.RegisterEntityTranslator( _
              New EntityTranslators.ChangeFoodRuleDatasetTranslator(sessionId))
        entityTranslatorService.RegisterEntityTranslator( _
              New EntityTranslators.ChangeFoodRuleProdContainerTranslator(stfpId, userNames))
        entityTranslatorService.RegisterEntityTranslator( _
              New EntityTranslators.ChangeFoodRuleTranslator(stfpId, userNames))
        entityTranslatorService.RegisterEntityTranslator( _
              New EntityTranslators.ParticipantProfilesDatasetTranslator(sessionId))
        entityTranslatorService.RegisterEntityTranslator( _
              New EntityTranslators.ParticipantProfileTranslator(stfpId, userNames))
        entityTranslatorService.RegisterEntityTranslator( _
              New EntityTranslators.ModRXPartProfileTranslator(stfpId, userNames))
    End Sub
#End Region

End Class ' ModuleController
