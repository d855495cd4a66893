' Converts the participant-profile dataset between its client form, which holds ClientList
' collections, and its service form, which holds arrays plus a session ID. Each direction hands
' the active and deleted profile lists to the entity translator service, which converts the
' individual profiles with the translator registered for ParticipantProfile. The session ID is
' attached only on the way to the service; the constructor value is used unless it is empty, in
' which case the LoginService is asked.
#Region "Imports"
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Services.FoodManagement.BusinessObjects
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.LoginController.Interface.Services
Imports TALMEBEX.LoginController.Services
#End Region

Namespace EntityTranslators

    Public Class ParticipantProfilesDatasetTranslator
        Inherits EntityMapperTranslator(Of cParticipantProfilesDatasetEntity, ParticipantProfilesDatasetEntity)

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal sessionId As System.Guid)
            MyBase.New()
            _sessionId = sessionId
        End Sub
#End Region

#Region "Public Properties"

        Private _sessionId As Guid
        Public Overridable Property SessionID() As Guid
            Get
                Return _sessionId
            End Get
            Set(ByVal value As Guid)
                _sessionId = value
            End Set
        End Property
#End Region

#Region "Session Get Id"
        ''' <summary>
        ''' A new LoginService is created on each call when no ID was supplied, because the result
        ''' is not stored back in _sessionId.
        ''' </summary>
        Private Function GetSessionID() As System.Guid
            Dim result As System.Guid = System.Guid.Empty

            If _sessionId.Equals(Guid.Empty) OrElse _sessionId.Equals(Nothing) Then
                'if no Id is provided attempt to extract it from from the LoginService
                Dim loginService As ILoginService = New LoginService
                result = loginService.GetSessionID

            Else
                'return the provided Id
                result = _sessionId

            End If

            Return result

        End Function
#End Region

#Region "EntityMapper"

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, _
            ByVal value As cParticipantProfilesDatasetEntity) As ParticipantProfilesDatasetEntity
            Dim mapped As New ParticipantProfilesDatasetEntity

            ' Both lists are copied to arrays before translation, so the request carries snapshots
            ' of them; each list must be non-Nothing, since ToArray is called on it directly.
            mapped.SessionID = GetSessionID()
            mapped.ParticipantProfileList = service.Translate(Of ParticipantProfile())(value.cParticipantProfileList.ToArray)
            mapped.ParticipantProfileDeletedList = service.Translate(Of ParticipantProfile())(value.cParticipantProfileDeletedList.ToArray)
            Return mapped

        End Function


        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
            ByVal value As ParticipantProfilesDatasetEntity) As cParticipantProfilesDatasetEntity
            Dim mapped As New cParticipantProfilesDatasetEntity


            ' The returned arrays are wrapped in new ClientList instances to give the business
            ' entity its list type; the SessionID from the service entity is not copied back.
            Dim participantProfileList = service.Translate(Of cParticipantProfile())(value.ParticipantProfileList)
            mapped.cParticipantProfileList = New ClientList(Of cParticipantProfile)(participantProfileList)

            Dim participantProfileDeletedList = service.Translate(Of cParticipantProfile())(value.ParticipantProfileDeletedList)
            mapped.cParticipantProfileDeletedList = New ClientList(Of cParticipantProfile)(participantProfileDeletedList)

            Return mapped

        End Function
#End Region

    End Class 'ParticipantProfilesDatasetTranslator
End Namespace 'TALMEBEX.FoodManagement.ChangeFoodRule.EntityTranslators
