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
    ''' Maps a change food rule between client and service types, together with its active and
    ''' deleted food-row lists.
    ''' </summary>
    Public Class ChangeFoodRuleTranslator
        Inherits EntityMapperTranslator(Of cChangeFoodRule, TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRule)

#Region " Constructors "
        ''' <summary>
        ''' Leaves _stfpId empty and _users Nothing, so both are obtained from LoginService when
        ''' first needed.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Guid.Empty for stfpId behaves like the parameterless constructor; a users map given here
        ''' is used as is and never refreshed from LoginService.
        ''' </summary>
        Public Sub New(ByVal stfpId As System.Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub
#End Region

#Region "WorkTracker Get Id"
        Private _stfpId As Guid

        ''' <summary>
        ''' Uses the staff id given to the constructor; when that is empty, LoginService is asked.
        ''' </summary>
        Private Function GetStfpID() As System.Guid
            If _stfpId.Equals(Guid.Empty) Then
                Dim loginService As ILoginService = New LoginService
                ' Not cached: each stamp asked for while _stfpId is empty makes a fresh
                ' LoginService call, two for a new rule.
                Return loginService.GetStfpID
            End If
            Return _stfpId
        End Function
#End Region

#Region "Get UserName from Dictionary"
        Private _users As Dictionary(Of Guid, String)

        Private Function GetUserName(ByVal id As Guid) As String
            If _users Is Nothing Then
                Dim loginService As ILoginService = New LoginService
                ' Stored in _users, so the name map is fetched at most once per translator unless
                ' LoginService returns Nothing.
                _users = loginService.GetUserNames
            End If
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                Return _users(id)
            End If
            ' A modifier id missing from the map leaves ModifiedUserName empty instead of failing
            ' the load.
            Return String.Empty
        End Function
#End Region

#Region "EntityMapper"

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, _
            ByVal value As cChangeFoodRule) As TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRule
            Dim mapped As New TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRule

            ' isChanged on the client is computed when read, from the values recorded in
            ' OriginalValues at load time, so it reflects the user's edits before this save.
            mapped.isNew = value.isNew
            mapped.isChanged = value.isChanged
            mapped.ID = value.ID
            mapped.Name = value.Name
            mapped.PPro_ID = value.PPro_ID

            ' New and changed records get a new modify stamp; only new ones get insert stamps.
            If value.isChanged Or value.isNew Then
                ' The same stamp rules run again, per row, when the food rows are translated
                ' below; each row is stamped from its own isNew and isChanged, not from the
                ' rule's.
                mapped.ModifyStfpID = GetStfpID()
                mapped.ModifyDt = DateTime.UtcNow
            Else
                ' A rule that is neither new nor changed goes back with the stamps it was loaded
                ' with.
                mapped.ModifyStfpID = value.ModifyStfpID
                mapped.ModifyDt = value.ModifyDt
            End If
            If value.isNew Then
                mapped.InsertStfpID = GetStfpID()
                mapped.InsertDt = DateTime.UtcNow
            Else
                mapped.InsertStfpID = value.InsertStfpID
                mapped.InsertDt = value.InsertDt
            End If

            'Map Collections
            mapped.ChangeFoodRuleProdContainerList = service.Translate(Of ChangeFoodRuleProdContainer())(value.cChangeFoodRuleProdContainerList.ToArray)
            ' Both food-row lists must be set, as ToArray is called on each with no null check;
            ' deleted rows travel in their own list, apart from the active ones.
            mapped.ChangeFoodRuleProdContainerDeletedList = service.Translate(Of ChangeFoodRuleProdContainer())(value.cChangeFoodRuleProdContainerDeletedList.ToArray)

            Return mapped
        End Function

        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
            ByVal value As TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRule) As cChangeFoodRule
            Dim mapped As New cChangeFoodRule(False)

            ' Snapshot of the values as loaded, for change tracking.
            mapped.OriginalValues.Clear()

            mapped.ID = value.ID
            ' Keys must match the client property names exactly, because isChanged looks each one
            ' up by name and reads that property.
            mapped.OriginalValues.Add("ID", value.ID)
            mapped.Name = value.Name
            mapped.OriginalValues.Add("Name", value.Name)
            mapped.PPro_ID = value.PPro_ID
            mapped.OriginalValues.Add("PPro_ID", value.PPro_ID)

            mapped.ModifyStfpID = value.ModifyStfpID
            mapped.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Looked up from the modifier's id via the user map; an unknown id gives an empty
            ' name.
            mapped.ModifiedUserName = GetUserName(value.ModifyStfpID)
            mapped.ModifyDt = value.ModifyDt
            mapped.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' The stored time is read as UTC, so a rule saved at 14:05 UTC shows as 09:05 in a
            ' zone five hours behind.
            mapped.LocalModifiedDt = value.ModifyDt.ToLocalTime
            ' The text form uses a 24-hour clock and the culture's date separator, and is not part
            ' of the snapshot, so it never sets isChanged.
            mapped.LocalModifiedDate = mapped.LocalModifiedDt.ToString("MM/dd/yyyy HH:mm")

            mapped.InsertStfpID = value.InsertStfpID
            mapped.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            mapped.InsertDt = value.InsertDt
            mapped.OriginalValues.Add("InsertDt", value.InsertDt)
            ' Converted like ModifyDt but given no text form.
            mapped.LocalInsertDt = value.InsertDt.ToLocalTime()

            'Map Collections
            Dim prodContainerList = service.Translate(Of cChangeFoodRuleProdContainer())(value.ChangeFoodRuleProdContainerList)
            ' The row lists are not added to this rule's snapshot; the rows are copied into new
            ' ClientList instances that allow new rows in bound grids.
            mapped.cChangeFoodRuleProdContainerList = New ClientList(Of cChangeFoodRuleProdContainer)(prodContainerList)

            Dim prodContainerDeletedList = service.Translate(Of cChangeFoodRuleProdContainer())(value.ChangeFoodRuleProdContainerDeletedList)
            ' Rows the service reports as deleted are loaded into their own list, kept apart from
            ' the active rows.
            mapped.cChangeFoodRuleProdContainerDeletedList = New ClientList(Of cChangeFoodRuleProdContainer)(prodContainerDeletedList)

            Return mapped
        End Function

#End Region

    End Class ' ChangeFoodRuleTranslator

End Namespace 'TALMEBEX.FoodManagement.ChangeFoodRule.EntityTranslators
