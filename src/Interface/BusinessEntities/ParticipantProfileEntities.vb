#Region "Imports"
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
#End Region

Namespace [Interface].BusinessEntities

    ''' <summary>The participant profiles that a change food rule can arrive at.</summary>
    Public Class cParticipantProfilesDatasetEntity
        ''' <summary>
        ''' The initializer gives every new dataset its own empty list, so callers can add profiles
        ''' to it at once without a Nothing check.
        ''' </summary>
        Public Property cParticipantProfileList() As New ClientList(Of cParticipantProfile)
        ''' <summary>
        ''' Deleted profiles are held in this separate list, apart from the live ones above.
        ''' </summary>
        Public Property cParticipantProfileDeletedList() As New ClientList(Of cParticipantProfile)
    End Class

    Public Class cParticipantProfile
        Inherits ClientEntity
        Public Property ParticipantTypeCd() As String
        Public Property BFLevelCd() As String
        Public Property SpecialDietIn() As Boolean
        Public Property MultiplesIn() As Boolean
        Public Property MinAgeMoNr() As Integer
        Public Property MaxAgeMoNr() As Integer
        Public Property Status() As String
        Public Property FoodPackageSwitchIn() As Boolean
        Public Property HasChangeFoodRule() As Boolean
        Public Property ModifiedDate() As String
        Public Property DisplayName() As String
        ''' <summary>
        ''' Each profile owns its own pair of link lists, live and deleted, created empty with the
        ''' instance. This pairing follows the same pattern as the dataset's profile lists.
        ''' </summary>
        Public Property cModRXPartProfileList() As New ClientList(Of cModRXPartProfile)
        Public Property cModRXPartProfileDeletedList() As New ClientList(Of cModRXPartProfile)
    End Class

    ''' <summary>Links a prescription (food package) to a participant profile.</summary>
    Public Class cModRXPartProfile
        Inherits ClientEntity
        ''' <summary>
        ''' Both IDs are Guid structures, so a link that has not been filled in holds Guid.Empty,
        ''' never Nothing.
        ''' </summary>
        Public Property MRx_ID() As Guid
        Public Property PPro_ID() As Guid
        Public Property DefaultModelIn() As Boolean
    End Class

End Namespace
