' Converts ModRXPartProfile records between the client-side cModRXPartProfile entity and the
' ModRXPartProfile service entity. Going to the service, new records are stamped with the
' inserting staff ID and the current UTC time, while existing records keep their stored values.
' Coming back, each field is copied and also recorded in OriginalValues under its property name,
' and the insert time is converted to local time. The staff ID and user dictionary given to the
' constructor take precedence, and the LoginService is asked only when they are empty or Nothing.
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
    Public Class ModRXPartProfileTranslator
        Inherits EntityMapperTranslator(Of cModRXPartProfile, ModRXPartProfile)

#Region " Constructors "
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Receives the staff ID and the ID-to-name dictionary read once at registration; an empty
        ''' Guid or Nothing here makes the lookups below fall back to a fresh LoginService.
        ''' </summary>
        Public Sub New(ByVal stfpId As System.Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub
#End Region

#Region "Public Properties"

        Private _stfpId As Guid
        Public Overridable Property StfpID() As Guid
            Get
                Return _stfpId
            End Get
            Set(ByVal value As Guid)
                _stfpId = value
            End Set
        End Property
#End Region

#Region "WorkTracker Get Id"

        ''' <summary>
        ''' Returns the constructor-supplied staff ID unless it is the empty Guid, in which case a
        ''' new LoginService is asked on every call, because the fetched value is not written back
        ''' to _stfpId.
        ''' </summary>
        Private Function GetStfpID() As System.Guid
            Dim result As System.Guid = System.Guid.Empty

            If _stfpId.Equals(Guid.Empty) OrElse _stfpId.Equals(Nothing) Then
                'if no Id is provided attempt to extract it from from the LoginService
                Dim loginService As ILoginService = New LoginService
                result = loginService.GetStfpID

            Else
                'return the provided Id
                result = _stfpId

            End If

            Return result


        End Function
#End Region

#Region "Get UserName from Dictionary"
        Private _users As Dictionary(Of Guid, String)

        ''' <summary>
        ''' Looks up a display name by user ID; the dictionary is fetched from LoginService only
        ''' while _users is Nothing and is then kept, and an unknown ID or a Nothing dictionary
        ''' yields an empty string.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim result As String = String.Empty

            If _users Is Nothing Then
                'attempt to populate the users list from the Login Service
                Dim loginService As ILoginService = New LoginService
                _users = loginService.GetUserNames
            End If

            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                result = _users(id)
            End If


            Return result
        End Function

#End Region


#Region "EntityMapper"

        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, _
            ByVal value As cModRXPartProfile) As ModRXPartProfile
            Dim mapped As New ModRXPartProfile


            mapped.isNew = value.isNew
            mapped.isChanged = value.isChanged
            mapped.ID = value.ID
            mapped.MRx_ID = value.MRx_ID
            mapped.PPro_ID = value.PPro_ID
            mapped.DefaultModelIn = value.DefaultModelIn


            'populate InsertStfpID and InsertDt
            If value.isNew Then
                ' Only new records get the current staff ID, so saving an existing record keeps
                ' the creator it already had.
                mapped.InsertStfpID = GetStfpID()
            Else
                mapped.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                ' Insert times go to the service in UTC; ServiceToBusiness converts them back for
                ' LocalInsertDt.
                mapped.InsertDt = DateTime.UtcNow
            Else
                mapped.InsertDt = value.InsertDt
            End If

            Return mapped
        End Function


        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
            ByVal value As ModRXPartProfile) As cModRXPartProfile
            Dim mapped As New cModRXPartProfile

            ' Cleared first so the snapshot holds only the six values recorded below, keyed by
            ' property name.
            mapped.OriginalValues.Clear()

            mapped.ID = value.ID
            mapped.OriginalValues.Add("ID", value.ID)
            mapped.MRx_ID = value.MRx_ID
            mapped.OriginalValues.Add("MRx_ID", value.MRx_ID)
            mapped.PPro_ID = value.PPro_ID
            mapped.OriginalValues.Add("PPro_ID", value.PPro_ID)
            mapped.DefaultModelIn = value.DefaultModelIn
            mapped.OriginalValues.Add("DefaultModelIn", value.DefaultModelIn)

            'populate InsertStfpID and InsertDt
            mapped.InsertStfpID = value.InsertStfpID
            mapped.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            mapped.InsertDt = value.InsertDt
            mapped.OriginalValues.Add("InsertDt", value.InsertDt)
            ' ToLocalTime treats an Unspecified-kind value as UTC, so 10:00 stored with a local
            ' offset of +02:00 gives 12:00, while OriginalValues keeps the stored value.
            mapped.LocalInsertDt = value.InsertDt.ToLocalTime()

            Return mapped
        End Function

#End Region

    End Class ' Class ModRXPartProfileTranslator

End Namespace 'TALMEBEX.FoodManagement.ChangeFoodRule.EntityTranslators
