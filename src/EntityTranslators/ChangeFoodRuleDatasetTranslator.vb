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

    ''' <summary>
    ''' Top-level container for a save or load of change food rules. It carries the session id and
    ''' the active and deleted rule lists, each translated record by record.
    ''' </summary>
    Public Class ChangeFoodRuleDatasetTranslator
        Inherits EntityMapperTranslator(Of cChangeFoodRuleDatasetEntity, ChangeFoodRuleDatasetEntity)

#Region " Constructors "

        ''' <summary>
        ''' With no session id given, _sessionId stays Guid.Empty, so GetSessionID asks LoginService
        ''' each time BusinessToService runs.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Passing Guid.Empty here behaves exactly like the parameterless constructor, since
        ''' GetSessionID tests for that value.
        ''' </summary>
        Public Sub New(ByVal sessionId As System.Guid)
            MyBase.New()
            _sessionId = sessionId
        End Sub
#End Region

#Region "Session Get Id"
        Private _sessionId As Guid

        ''' <summary>
        ''' Uses the session id given to the constructor; when that is empty, LoginService is asked.
        ''' </summary>
        Private Function GetSessionID() As System.Guid
            If _sessionId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService
                ' The id from LoginService is returned without being stored in _sessionId, so
                ' every later call asks LoginService again.
                Return loginService.GetSessionID
            End If
            Return _sessionId
        End Function
#End Region

#Region "EntityMapper"

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, _
            ByVal value As cChangeFoodRuleDatasetEntity) As ChangeFoodRuleDatasetEntity
            Dim mapped As New ChangeFoodRuleDatasetEntity

            ' Only the outgoing dataset carries a session id; ServiceToBusiness never reads
            ' SessionID back into the client entity.
            mapped.SessionID = GetSessionID()
            ' Both client lists must be set, because ToArray is called on each with no null check;
            ' an empty list yields an empty array rather than Nothing.
            mapped.ChangeFoodRuleList = service.Translate(Of TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRule())(value.cChangeFoodRuleList.ToArray)
            mapped.ChangeFoodRuleDeletedList = service.Translate(Of TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRule())(value.cChangeFoodRuleDeletedList.ToArray)
            Return mapped

        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
            ByVal value As ChangeFoodRuleDatasetEntity) As cChangeFoodRuleDatasetEntity
            Dim mapped As New cChangeFoodRuleDatasetEntity

            ' The ClientList constructor builds a fresh List from the translated array and sets
            ' AllowNew, so the client lists are separate from the arrays and grids bound to them
            ' can add rows.
            Dim changeFoodRuleList = service.Translate(Of cChangeFoodRule())(value.ChangeFoodRuleList)
            mapped.cChangeFoodRuleList = New ClientList(Of cChangeFoodRule)(changeFoodRuleList)

            Dim changeFoodRuleDeletedList = service.Translate(Of cChangeFoodRule())(value.ChangeFoodRuleDeletedList)
            mapped.cChangeFoodRuleDeletedList = New ClientList(Of cChangeFoodRule)(changeFoodRuleDeletedList)

            Return mapped

        End Function
#End Region

    End Class 'ChangeFoodRuleDatasetTranslator
End Namespace 'TALMEBEX.FoodManagement.ChangeFoodRule.EntityTranslators
