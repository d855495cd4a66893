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
    ''' Maps a participant profile between client and service types, together with its active and
    ''' deleted prescription-link lists.
    ''' </summary>
    Public Class ParticipantProfileTranslator
        Inherits EntityMapperTranslator(Of cParticipantProfile, ParticipantProfile)

#Region " Constructors "
        ''' <summary>
        ''' The parameterless constructor leaves _stfpId as Guid.Empty and _users as Nothing, so
        ''' GetStfpID and GetUserName each fall back to a new LoginService the first time they need
        ''' a value.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Supplying an id and a name lookup lets the translator work without calling the login
        ''' service. The dictionary is stored by reference, so later changes to it by the caller
        ''' show up in name lookups.
        ''' </summary>
        Public Sub New(ByVal stfpId As System.Guid, ByVal users As Dictionary(Of Guid, String))
            MyBase.New()
            _stfpId = stfpId
            _users = users
        End Sub
#End Region

#Region "Public Properties"

        Private _stfpId As Guid
        ''' <summary>
        ''' Setting this back to Guid.Empty makes GetStfpID ask the login service again on its next
        ''' call.
        ''' </summary>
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
        ''' Returns the id used for the audit stamps in BusinessToService: the supplied id when
        ''' there is one, otherwise the login service's current id.
        ''' </summary>
        Private Function GetStfpID() As System.Guid
            Dim result As System.Guid = System.Guid.Empty

            If _stfpId.Equals(Guid.Empty) OrElse _stfpId.Equals(Nothing) Then
                'if no Id is provided attempt to extract it from from the LoginService
                Dim loginService As ILoginService = New LoginService
                ' The result is not stored in _stfpId, so each call without a supplied id creates
                ' a new LoginService and asks again. A new record triggers two such calls, one for
                ' the modify stamp and one for the insert stamp.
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
        ''' Resolves a user id to a display name for ServiceToBusiness. The lookup is loaded at most
        ''' once while the login service returns a non-null dictionary; if it returns Nothing, every
        ''' later call tries again.
        ''' </summary>
        Private Function GetUserName(ByVal id As Guid) As String
            Dim result As String = String.Empty

            If _users Is Nothing Then
                'attempt to populate the users list from the Login Service
                Dim loginService As ILoginService = New LoginService
                _users = loginService.GetUserNames
            End If

            ' Checking ContainsKey first means an unknown id, including Guid.Empty, yields
            ' String.Empty instead of throwing KeyNotFoundException.
            If _users IsNot Nothing AndAlso _users.ContainsKey(id) Then
                result = _users(id)
            End If


            Return result
        End Function

#End Region


#Region "EntityMapper"

        ''' <summary>
        ''' Copies the scalar fields, decides the four audit stamps from the isNew and isChanged
        ''' flags, and translates both child lists through the same service. New record: all four
        ''' stamps are fresh. Changed only: the modify stamps are fresh and the insert stamps are
        ''' kept. Neither flag: all four are copied as they are.
        ''' </summary>
        Protected Overrides Function BusinessToService(ByVal service As IEntityTranslatorService, _
            ByVal value As cParticipantProfile) As ParticipantProfile
            Dim mapped As New ParticipantProfile


            mapped.isNew = value.isNew
            mapped.isChanged = value.isChanged
            mapped.ID = value.ID
            mapped.ParticipantTypeCd = value.ParticipantTypeCd
            mapped.SpecialDietIn = value.SpecialDietIn
            mapped.MultiplesIn = value.MultiplesIn
            mapped.MinAgeMoNr = value.MinAgeMoNr
            mapped.MaxAgeMoNr = value.MaxAgeMoNr
            mapped.Status = value.Status

            'populate Modify/Insert (StfpID/Dt)
            If value.isChanged Or value.isNew Then
                mapped.ModifyStfpID = GetStfpID()
            Else
                mapped.ModifyStfpID = value.ModifyStfpID
            End If
            If value.isChanged Or value.isNew Then
                ' ModifyDt and InsertDt come from separate UtcNow reads, so on a new record they
                ' can differ by a few ticks.
                mapped.ModifyDt = DateTime.UtcNow
            Else
                mapped.ModifyDt = value.ModifyDt
            End If

            ' Insert stamps are set only for new records. An edit never changes who created the
            ' record or when.
            If value.isNew Then
                mapped.InsertStfpID = GetStfpID()
            Else
                mapped.InsertStfpID = value.InsertStfpID
            End If
            If value.isNew Then
                mapped.InsertDt = DateTime.UtcNow
            Else
                mapped.InsertDt = value.InsertDt
            End If

            mapped.FoodPackageSwitchIn = value.FoodPackageSwitchIn
            mapped.BFLevelCd = value.BFLevelCd
            mapped.HasChangeFoodRule = value.HasChangeFoodRule

            'Map Collections
            mapped.ModRXPartProfileList = service.Translate(Of ModRXPartProfile())(value.cModRXPartProfileList.ToArray)
            mapped.ModRXPartProfileDeletedList = service.Translate(Of ModRXPartProfile())(value.cModRXPartProfileDeletedList.ToArray)

            Return mapped
        End Function


        ''' <summary>
        ''' Builds the client object and records each persisted field in OriginalValues under its
        ''' property name. The derived display fields (ModifiedUserName, ModifiedDate,
        ''' LocalModifiedDt, LocalInsertDt) are not recorded there.
        ''' </summary>
        Protected Overrides Function ServiceToBusiness(ByVal service As IEntityTranslatorService, _
            ByVal value As ParticipantProfile) As cParticipantProfile
            Dim mapped As New cParticipantProfile

            ' Snapshot of the values as loaded, cleared first so nothing is carried over from a
            ' previous load.
            mapped.OriginalValues.Clear()

            mapped.ID = value.ID
            mapped.OriginalValues.Add("ID", value.ID)
            mapped.ParticipantTypeCd = value.ParticipantTypeCd
            mapped.OriginalValues.Add("ParticipantTypeCd", value.ParticipantTypeCd)
            mapped.SpecialDietIn = value.SpecialDietIn
            mapped.OriginalValues.Add("SpecialDietIn", value.SpecialDietIn)
            mapped.MultiplesIn = value.MultiplesIn
            mapped.OriginalValues.Add("MultiplesIn", value.MultiplesIn)
            mapped.MinAgeMoNr = value.MinAgeMoNr
            mapped.OriginalValues.Add("MinAgeMoNr", value.MinAgeMoNr)
            mapped.MaxAgeMoNr = value.MaxAgeMoNr
            mapped.OriginalValues.Add("MaxAgeMoNr", value.MaxAgeMoNr)
            mapped.Status = value.Status
            mapped.OriginalValues.Add("Status", value.Status)

            'populate Modify/Insert (StfpID/Dt)
            mapped.ModifyStfpID = value.ModifyStfpID
            mapped.OriginalValues.Add("ModifyStfpID", value.ModifyStfpID)
            ' Gives String.Empty when the id is not in the name lookup.
            mapped.ModifiedUserName = GetUserName(value.ModifyStfpID)
            mapped.ModifyDt = value.ModifyDt
            mapped.OriginalValues.Add("ModifyDt", value.ModifyDt)
            ' Formatted from the UTC value, so near midnight it can differ from LocalModifiedDt.
            ' For example, 02:00 UTC on a UTC-5 machine is 21:00 on the previous day locally. The
            ' "/" in the format is replaced by the current culture's date separator.
            mapped.ModifiedDate = value.ModifyDt.ToString("MM/dd/yyyy")
            ' ToLocalTime treats a DateTime whose Kind is Unspecified as UTC. A value already
            ' marked Local is returned unchanged.
            mapped.LocalModifiedDt = value.ModifyDt.ToLocalTime

            mapped.InsertStfpID = value.InsertStfpID
            mapped.OriginalValues.Add("InsertStfpID", value.InsertStfpID)
            mapped.InsertDt = value.InsertDt
            mapped.OriginalValues.Add("InsertDt", value.InsertDt)
            ' The insert time gets only a local copy; unlike the modify time, it has no formatted
            ' date string.
            mapped.LocalInsertDt = value.InsertDt.ToLocalTime()


            mapped.FoodPackageSwitchIn = value.FoodPackageSwitchIn
            mapped.OriginalValues.Add("FoodPackageSwitchIn", value.FoodPackageSwitchIn)
            mapped.BFLevelCd = value.BFLevelCd
            mapped.OriginalValues.Add("BFLevelCd", value.BFLevelCd)
            mapped.HasChangeFoodRule = value.HasChangeFoodRule
            mapped.OriginalValues.Add("HasChangeFoodRule", value.HasChangeFoodRule)

            'Map Collections
            Dim modRxPartProfileList = service.Translate(Of cModRXPartProfile())(value.ModRXPartProfileList)
            ' Each translated array is wrapped in a new ClientList, so the active and deleted
            ' lists are separate objects on the client side.
            mapped.cModRXPartProfileList = New ClientList(Of cModRXPartProfile)(modRxPartProfileList)

            Dim modRxPartProfileDeletedList = service.Translate(Of cModRXPartProfile())(value.ModRXPartProfileDeletedList)
            mapped.cModRXPartProfileDeletedList = New ClientList(Of cModRXPartProfile)(modRxPartProfileDeletedList)

            Return mapped
        End Function

#End Region

    End Class ' ParticipantProfileTranslator

End Namespace 'TALMEBEX.FoodManagement.ChangeFoodRule.EntityTranslators
