' Stand-ins for the services of the program's other modules that this module looks things up
' in: codes, system parameters, error messages, food-rule lookups (with their cache), cache
' configuration and security. Each reads the sample data.
Imports TALMEBEX.CacheConfigController.Interface.Services
Imports TALMEBEX.CodeController.Interface.BusinessEntities
Imports TALMEBEX.CodeController.Interface.Services
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface.Services
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface.Services
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.SecurityController.Interface.Services
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities
Imports TALMEBEX.SystemParameterController.Interface.Services

Namespace TALMEBEX.Stubs

    ''' <summary>Code records: Code|code type|assigned code|description|status.</summary>
    Public Class CodeService
        Implements ICodeService
        Private ReadOnly _data As SampleData

        Public Sub New(ByVal data As SampleData)
            _data = data
        End Sub

        Public Function GetCodeList(ByVal codeType As cCodeType.CodeTypeEnum, ByVal includeInactive As Boolean) As cCodeType Implements ICodeService.GetCodeList
            Dim result As New cCodeType()
            For Each code As String() In _data.Records("Code")
                If code(0) = codeType.ToString() AndAlso (includeInactive OrElse code(3) = "A") Then
                    result.cCodeList.Add(New cCode With {.AssignedCd = code(1), .LongDc = code(2), .Status = code(3)})
                End If
            Next
            Return result
        End Function

        Public Function GetCodeDescription(ByVal codeType As cCodeType.CodeTypeEnum, ByVal code As String) As String Implements ICodeService.GetCodeDescription
            Return (From item In GetCodeList(codeType, True).cCodeList Where item.AssignedCd = code Select item.LongDc).FirstOrDefault()
        End Function
    End Class

    ''' <summary>System parameter records: SystemParameter|name|character value.</summary>
    Public Class SystemParameterService
        Implements ISystemParameterService
        Private ReadOnly _data As SampleData

        Public Sub New(ByVal data As SampleData)
            _data = data
        End Sub

        Public Function GetSystemParameter(ByVal name As String) As cSystemParameter Implements ISystemParameterService.GetSystemParameter
            Return New cSystemParameter With {.CharacterValue = (From p In _data.Records("SystemParameter") Where p(0) = name Select p(1)).FirstOrDefault()}
        End Function
    End Class

    ''' <summary>Error message records: ErrorMessage|number|text.</summary>
    Public Class ErrorMessageService
        Implements IErrorMessageService
        Private ReadOnly _data As SampleData

        Public Sub New(ByVal data As SampleData)
            _data = data
        End Sub

        Public Function GetErrorMessage(ByVal errorNumber As Integer) As cErrorMessage Implements IErrorMessageService.GetErrorMessage
            Return New cErrorMessage With {.PublicErrorDc = (From m In _data.Records("ErrorMessage") Where m(0) = errorNumber.ToString() Select m(1)).First()}
        End Function
    End Class

    ''' <summary>
    ''' Food-rule lookups: Category|id|number, Product|id|category id|subcategory number|issuance
    ''' code and Container|id|product id|name|status. Lists are built once and handed out again
    ''' until a refresh is asked for or the cache is cleared; only containers have a status.
    ''' </summary>
    Public Class FoodRuleService
        Implements IFoodRuleService
        Private ReadOnly _data As SampleData
        Private _containers As ClientList(Of cProdContainerReadOnly)
        Private _products As ClientList(Of cProductReadOnly)
        Private _categories As ClientList(Of cFoodCategoryReadOnly)

        Public Sub New(ByVal data As SampleData)
            _data = data
        End Sub

        Public Sub ClearCache()
            _containers = Nothing
            _products = Nothing
            _categories = Nothing
        End Sub

        Public Function GetContainers(ByVal refresh As Boolean, ByVal includeInactive As Boolean) As ClientList(Of cProdContainerReadOnly) Implements IFoodRuleService.GetContainers
            If refresh OrElse _containers Is Nothing Then
                _containers = New ClientList(Of cProdContainerReadOnly)(From c In _data.Records("Container") Select New cProdContainerReadOnly With {
                    .ID = SampleData.Id(c(0)), .Prod_ID = SampleData.Id(c(1)), .FIDc = c(2), .Status = c(3)})
            End If
            If includeInactive Then Return _containers
            Return New ClientList(Of cProdContainerReadOnly)(From c In _containers Where c.Status = "A")
        End Function

        Public Function GetProducts(ByVal refresh As Boolean, ByVal includeInactive As Boolean) As ClientList(Of cProductReadOnly) Implements IFoodRuleService.GetProducts
            If refresh OrElse _products Is Nothing Then
                _products = New ClientList(Of cProductReadOnly)(From p In _data.Records("Product") Select New cProductReadOnly With {
                    .ID = SampleData.Id(p(0)), .FC_ID = SampleData.Id(p(1)), .SubCategoryNr = Integer.Parse(p(2)), .DecimalBasedIssuanceCd = p(3)})
            End If
            Return _products
        End Function

        Public Function GetFoodCategories(ByVal refresh As Boolean, ByVal includeInactive As Boolean) As ClientList(Of cFoodCategoryReadOnly) Implements IFoodRuleService.GetFoodCategories
            If refresh OrElse _categories Is Nothing Then
                _categories = New ClientList(Of cFoodCategoryReadOnly)(From c In _data.Records("Category") Select New cFoodCategoryReadOnly With {
                    .ID = SampleData.Id(c(0)), .CategoryNr = Integer.Parse(c(1))})
            End If
            Return _categories
        End Function
    End Class

    ''' <summary>Cache configuration: updating the food rules clears the food-rule lookups' cache.</summary>
    Public Class CacheConfigService
        Implements ICacheConfigService
        Private ReadOnly _foodRules As FoodRuleService

        Public Sub New(ByVal foodRules As FoodRuleService)
            _foodRules = foodRules
        End Sub

        Public Sub UpdateFoodRule() Implements ICacheConfigService.UpdateFoodRule
            _foodRules.ClearCache()
        End Sub
    End Class

    ''' <summary>Unit permission records: Permission|unit|add|edit|delete (Y or N).</summary>
    Public Class SecurityService
        Implements ISecurityService
        Private ReadOnly _data As SampleData

        Public Sub New(ByVal data As SampleData)
            _data = data
        End Sub

        Public Function GetUnitPermission(ByVal unitName As String) As IUnitAccess Implements ISecurityService.GetUnitPermission
            Return (From p In _data.Records("Permission") Where p(0) = unitName Select New UnitAccess(p)).FirstOrDefault()
        End Function

        Private Class UnitAccess
            Implements IUnitAccess
            Private ReadOnly _record As String()

            Public Sub New(ByVal record As String())
                _record = record
            End Sub

            Public ReadOnly Property CanAdd() As Boolean Implements IUnitAccess.CanAdd
                Get
                    Return SampleData.Flag(_record(1))
                End Get
            End Property

            Public ReadOnly Property CanEdit() As Boolean Implements IUnitAccess.CanEdit
                Get
                    Return SampleData.Flag(_record(2))
                End Get
            End Property

            Public ReadOnly Property CanDelete() As Boolean Implements IUnitAccess.CanDelete
                Get
                    Return SampleData.Flag(_record(3))
                End Get
            End Property
        End Class
    End Class

End Namespace
