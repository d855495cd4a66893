' The food-management service's business objects and its client proxy.
Imports TALMEBEX.Services.FoodManagement.BusinessObjects

Namespace TALMEBEX.Services.FoodManagement.BusinessObjects

    ''' <summary>Change state and insert/modify stamps that every record carries.</summary>
    Public MustInherit Class BusinessObject
        ''' <summary>
        ''' isNew and isChanged carry the record's change state, so the saving side can tell which
        ''' records to insert and which to update.
        ''' </summary>
        Public Property isNew() As Boolean
        Public Property isChanged() As Boolean
        ''' <summary>
        ''' The client side gives a new record its ID when the record is built, so a new record
        ''' already has a Guid before it is first saved.
        ''' </summary>
        Public Property ID() As Guid
        Public Property InsertStfpID() As Guid
        Public Property InsertDt() As DateTime
        Public Property ModifyStfpID() As Guid
        Public Property ModifyDt() As DateTime
    End Class

    Public Class ChangeFoodRuleDatasetEntity
        Public Property SessionID() As Guid
        ''' <summary>
        ''' The arrays start empty rather than Nothing, so a dataset with no rules can be looped
        ''' over without a null check.
        ''' </summary>
        Public Property ChangeFoodRuleList() As ChangeFoodRule() = {}
        ''' <summary>
        ''' Rules placed here are the ones to delete when the dataset is saved. They travel apart
        ''' from the list of live rules.
        ''' </summary>
        Public Property ChangeFoodRuleDeletedList() As ChangeFoodRule() = {}
    End Class

    Public Class ChangeFoodRule
        Inherits BusinessObject
        Public Property Name() As String
        ''' <summary>
        ''' This is the ID of the participant profile that the rule applies to. The client rejects
        ''' Guid.Empty here.
        ''' </summary>
        Public Property PPro_ID() As Guid
        Public Property ChangeFoodRuleProdContainerList() As ChangeFoodRuleProdContainer() = {}
        ''' <summary>
        ''' The food rows removed from this rule are sent in their own array, the same way as
        ''' deleted rules.
        ''' </summary>
        Public Property ChangeFoodRuleProdContainerDeletedList() As ChangeFoodRuleProdContainer() = {}
    End Class

    Public Class ChangeFoodRuleProdContainer
        Inherits BusinessObject
        ''' <summary>
        ''' This is the ID of the rule that owns the row. The client sets it when it builds the row.
        ''' </summary>
        Public Property CFRu_ID() As Guid
        Public Property PCon_ID() As Guid
        Public Property ChangeTypeCd() As String
        ''' <summary>
        ''' The client works with a DisplayQuantity for each row; this wire value is what gets
        ''' translated.
        ''' </summary>
        Public Property Quantity() As Decimal
    End Class

    Public Class ParticipantProfilesDatasetEntity
        Public Property SessionID() As Guid
        Public Property ParticipantProfileList() As ParticipantProfile() = {}
        Public Property ParticipantProfileDeletedList() As ParticipantProfile() = {}
    End Class

    Public Class ParticipantProfile
        Inherits BusinessObject
        Public Property ParticipantTypeCd() As String
        Public Property SpecialDietIn() As Boolean
        Public Property MultiplesIn() As Boolean
        Public Property MinAgeMoNr() As Integer
        Public Property MaxAgeMoNr() As Integer
        Public Property Status() As String
        Public Property FoodPackageSwitchIn() As Boolean
        Public Property BFLevelCd() As String
        ''' <summary>
        ''' This flag shows on the profile whether a change food rule is linked to it.
        ''' </summary>
        Public Property HasChangeFoodRule() As Boolean
        Public Property ModRXPartProfileList() As ModRXPartProfile() = {}
        Public Property ModRXPartProfileDeletedList() As ModRXPartProfile() = {}
    End Class

    Public Class ModRXPartProfile
        Inherits BusinessObject
        Public Property MRx_ID() As Guid
        ''' <summary>
        ''' This links the row to its ParticipantProfile, alongside MRx_ID.
        ''' </summary>
        Public Property PPro_ID() As Guid
        Public Property DefaultModelIn() As Boolean
    End Class

End Namespace

Namespace TALMEBEX.FoodManagement.FoodManagementProxyService
    Public Interface IFoodManagementProxyService
        Function GetChangeFoodRules() As ChangeFoodRuleDatasetEntity
        ''' <summary>
        ''' Profiles are loaded apart from the rules, so the rule screen can list them to choose a
        ''' PPro_ID.
        ''' </summary>
        Function GetParticipantProfiles() As ParticipantProfilesDatasetEntity
        ''' <summary>Applies the new, changed and deleted rules and rows; returns the whole saved dataset.</summary>
        Function SaveChangeFoodRules(ByVal dataset As ChangeFoodRuleDatasetEntity) As ChangeFoodRuleDatasetEntity
    End Interface
End Namespace
