' Defines what a view for changing a food rule must provide: the rule and food container it
' currently shows, and commands to bind data, switch read-only mode, set focus, and prepare for
' saving or closing.
#Region " Using "

Imports TALMEBEX.FoodManagement.ChangeFoodRule.Interface
Imports TALMEBEX.FoodManagement.FoodRuleController.Interface
Imports TALMEBEX.FoodManagement.LoginController
Imports TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.FoodManagement.ErrorMessageControllers.Interface
Imports TALMEBEX.Infrastructure.Library

#End Region

#Region " IChangeFoodRuleView "

Public Interface IChangeFoodRuleView

#Region " Properties "

    ReadOnly Property CurrentBoundItem() As cChangeFoodRule

    ReadOnly Property CurrentBoundFood() As cChangeFoodRuleProdContainer

#End Region

#Region " Methods "

    Sub MakeReadOnly(ByVal value As Boolean)

    Sub BindData()

    ''' <summary>
    ''' This overload differs only by taking a Guid, so callers pick it by passing an identifier.
    ''' </summary>
    Sub BindData(ByVal lastID As Guid)

    Sub SetFocus()

    Sub PrepareToSave()

    Sub PrepareToClose()

#End Region

End Interface

#End Region
