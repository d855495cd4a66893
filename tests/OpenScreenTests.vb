Imports TALMEBEX.FoodManagement.ChangeFoodRule
Imports TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities
Imports TALMEBEX.FoodManagement.FoodManagementProxyService
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.Services
Imports Xunit

''' <summary>Loading the module and opening the screen from the shell (jobs 1, 2 and 12).</summary>
Public Class OpenScreenTests

    <Fact>
    Public Sub LoadingTheModuleAddsItsWorkItemAndRegistersTheTranslators()
        ' Creating the harness runs ShellForm.Start, which loads the module into a new root
        ' WorkItem.
        Dim harness As New ShellHarness()
        Dim root = harness.Shell.RootWorkItem

        ' Loading must add exactly one controlled WorkItem for the module controller.
        Assert.Single(root.WorkItems.OfType(Of ControlledWorkItem(Of ModuleController))())
        ' The back end's rule data is translated into the dataset entity; this succeeds only if
        ' loading registered a translator for that pair of types.
        Dim rules = root.Services.Get(Of IEntityTranslatorService)().Translate(Of cChangeFoodRuleDatasetEntity)(
            root.Services.Get(Of IFoodManagementProxyService)().GetChangeFoodRules())
        Assert.Equal(3, rules.cChangeFoodRuleList.Count)
    End Sub

    <Fact>
    Public Sub TheNodeOpensTheScreenReadOnlyWithTheSortedRulesTheirProfileRowsAndLatestChange()
        ' The screen is opened by firing the node's topic, as a click on the tree node would.
        Dim view As ChangeFoodRuleView = New ShellHarness().OpenScreen()

        ' Rules are listed by name in alphabetical order, whatever order the back end returns.
        Assert.Equal({"Cereal for fully breastfed infants", "Infant at 6 months", "Mother stops breastfeeding"},
                     view.bsChangeFoodRule.Cast(Of cChangeFoodRule)().Select(Function(r) r.Name))
        Assert.True(view.txtChangeRuleName.ReadOnly)
        Assert.True(view.grdFoods.ReadOnly)
        Assert.Equal("Cereal for fully breastfed infants", view.txtChangeRuleName.Text)
        Assert.Equal("Infant - BF Fully Breastfed", view.cboProfile.Text)
        Assert.Equal({"Cereal, 36 oz", "Juice, 64 oz"}, view.CurrentBoundItem.cChangeFoodRuleProdContainerList.Select(Function(f) f.Name))
        ' Row 1 column 1 is the change type, shown by its display text.
        Assert.Equal("Remove", view.grdFoods.Rows(1).Cells(1).FormattedValue)
        ' The quantity cell holds a Decimal value, not text.
        Assert.Equal(1D, view.grdFoods.Rows(1).Cells(2).Value)
        ' The rule was changed on 11/20 by Lee Smith, its juice row on 11/25 by Kim Brown.
        Assert.Equal("Kim Brown", view.CurrentBoundItem.AllModifiedUser)
        Assert.StartsWith("11/25/2026", view.CurrentBoundItem.AllModifiedDate)
        ' A profile with an empty breastfeeding level gets a display name without a level part.
        Assert.Equal("Postpartum Woman", ShellHarness.Presenter(view).ParticipantProfiles.First(Function(p) p.ParticipantTypeCd = "P" AndAlso p.BFLevelCd = "").DisplayName)
    End Sub

    <Fact>
    Public Sub WithEbtDeliveryFoodItemsShowCategoryAndSubcategoryNumbersSortedThatWay()
        ' Every SystemParameter line is replaced by one record that sets the food benefit delivery
        ' method to EBT.
        Dim view As ChangeFoodRuleView = New ShellHarness(ShellHarness.Data("SystemParameter|", "SystemParameter|System.FoodBenefitDeliveryMethod|EBT")).OpenScreen()

        ' Under EBT each container's FIDc starts with its category and subcategory numbers.
        Dim names = ShellHarness.Presenter(view).AllContainers.Select(Function(c) c.FIDc).ToList()
        Assert.Equal("02-001 Milk, whole, gallon", names.First())
        Assert.Equal("21-001 Infant formula, powder 12.5 oz", names.Last())
        ' The list must already equal its own ordinal sort, so the number prefix orders the food
        ' items.
        Assert.Equal(names.OrderBy(Function(n) n, StringComparer.Ordinal), names)
        ' The food column's header also changes under EBT.
        Assert.Equal("Category / Subcategory", view.cboSubcategory.HeaderText)
        Assert.Equal("05-001 Cereal, 36 oz", view.grdFoods.Rows(0).Cells(0).FormattedValue)
    End Sub
End Class
