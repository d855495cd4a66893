' The contracts of the program's other modules that this module calls.
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities

Namespace TALMEBEX.CodeController.Interface.BusinessEntities
    Public Class cCode
        Public Property AssignedCd() As String
        Public Property LongDc() As String
        Public Property Status() As String
    End Class

    Public Class cCodeType
        ''' <summary>
        ''' No member is given a value, so they take 0 to 3 in the order declared; reordering them
        ''' changes the integer each one stands for.
        ''' </summary>
        Public Enum CodeTypeEnum
            ChangeTypeCd
            ParticipantTypeCd
            InfantBFLevelCd
            MotherBFLevelCd
        End Enum

        ''' <summary>
        ''' Declared with New, so each cCodeType starts with an empty list rather than Nothing until
        ''' the setter replaces it.
        ''' </summary>
        Public Property cCodeList() As New ClientList(Of cCode)
    End Class
End Namespace

Namespace TALMEBEX.CodeController.Interface.Services
    Public Interface ICodeService
        ''' <summary>
        ''' The codes come back wrapped in a cCodeType, to be read through its cCodeList.
        ''' </summary>
        Function GetCodeList(ByVal codeType As BusinessEntities.cCodeType.CodeTypeEnum, ByVal includeInactive As Boolean) As BusinessEntities.cCodeType
        Function GetCodeDescription(ByVal codeType As BusinessEntities.cCodeType.CodeTypeEnum, ByVal code As String) As String
    End Interface
End Namespace

Namespace TALMEBEX.SystemParameterController.Interface.BusinessEntities
    Public Class cSystemParameter
        Public Property CharacterValue() As String
    End Class
End Namespace

Namespace TALMEBEX.SystemParameterController.Interface.Services
    Public Interface ISystemParameterService
        ''' <summary>
        ''' The only member of the result is CharacterValue, a String, so a numeric or flag
        ''' parameter must be converted by the caller.
        ''' </summary>
        Function GetSystemParameter(ByVal name As String) As BusinessEntities.cSystemParameter
    End Interface
End Namespace

Namespace TALMEBEX.CacheConfigController.Interface.Services
    Public Interface ICacheConfigService
        ''' <summary>Refreshes the cached food-rule lookups.</summary>
        Sub UpdateFoodRule()
    End Interface
End Namespace

Namespace TALMEBEX.ErrorMessageController.Interface.BusinessEntities
    Public Class cErrorMessage
        Public Property PublicErrorDc() As String
    End Class
End Namespace

Namespace TALMEBEX.ErrorMessageController.Interface.Services
    Public Interface IErrorMessageService
        ''' <summary>Returns a new message object on every call.</summary>
        Function GetErrorMessage(ByVal errorNumber As Integer) As BusinessEntities.cErrorMessage
    End Interface
End Namespace

Namespace TALMEBEX.FoodRuleController.Interface.BusinessEntities
    Public Class cProdContainerReadOnly
        Public Property ID() As Guid
        Public Property Prod_ID() As Guid
        Public Property FIDc() As String
        Public Property Status() As String
    End Class

    Public Class cProductReadOnly
        Public Property ID() As Guid
        Public Property FC_ID() As Guid
        Public Property SubCategoryNr() As Integer
        Public Property DecimalBasedIssuanceCd() As String
    End Class

    Public Class cFoodCategoryReadOnly
        Public Property ID() As Guid
        Public Property CategoryNr() As Integer
    End Class
End Namespace

Namespace TALMEBEX.FoodRuleController.Interface.Services
    ''' <summary>Food-rule lookups; lists come from a cache unless a refresh is asked for.</summary>
    Public Interface IFoodRuleService
        ''' <summary>
        ''' All three return ClientList instances, so the results can be bound straight to grids and
        ''' combo boxes.
        ''' </summary>
        Function GetContainers(ByVal refresh As Boolean, ByVal includeInactive As Boolean) As ClientList(Of BusinessEntities.cProdContainerReadOnly)
        Function GetProducts(ByVal refresh As Boolean, ByVal includeInactive As Boolean) As ClientList(Of BusinessEntities.cProductReadOnly)
        Function GetFoodCategories(ByVal refresh As Boolean, ByVal includeInactive As Boolean) As ClientList(Of BusinessEntities.cFoodCategoryReadOnly)
    End Interface
End Namespace

Namespace TALMEBEX.SecurityController.Interface.Services
    Public Interface ISecurityService
        ''' <summary>The signed-in user's rights on a unit (screen), or Nothing when there are none.</summary>
        Function GetUnitPermission(ByVal unitName As String) As IUnitAccess
    End Interface
End Namespace

Namespace TALMEBEX.LoginController.Interface.Services
    ''' <summary>
    ''' The entity translators fall back on this service when they are built without a staff id, a
    ''' session id or a user map.
    ''' </summary>
    Public Interface ILoginService
        ''' <summary>
        ''' Supplies the insert and modify staff stamps when a translator holds Guid.Empty as its
        ''' own staff id.
        ''' </summary>
        Function GetStfpID() As Guid
        ''' <summary>
        ''' Fills SessionID of the outgoing dataset when the dataset translator was given no session
        ''' id.
        ''' </summary>
        Function GetSessionID() As Guid
        ''' <summary>
        ''' Maps staff ids to display names; the translators cache the returned map and resolve
        ''' ModifiedUserName from it.
        ''' </summary>
        Function GetUserNames() As Dictionary(Of Guid, String)
    End Interface
End Namespace
