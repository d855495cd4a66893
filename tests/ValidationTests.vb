Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Interface
Imports Xunit

''' <summary>The entities' validation rules, each failing once (job 7).</summary>
Public Class ValidationTests

    ''' <summary>
    ''' Formats each result as "code(param,...)", so one string compares both code and parameters; a
    ''' result without parameters becomes "code()".
    ''' </summary>
    Private Shared Function Errors(ByVal target As Object) As String()
        Return Validation.Validate(target).Cast(Of WICValidationResult)().Select(Function(r) r.Message & "(" & String.Join(",", r.Parameters) & ")").ToArray()
    End Function

    ''' <summary>
    ''' Adds the rule to the dataset so that duplicate-name checks see its siblings.
    ''' </summary>
    Private Shared Function Rule(ByVal name As String, ByVal dataset As cChangeFoodRuleDatasetEntity) As cChangeFoodRule
        Dim result As New cChangeFoodRule(True) With {.Name = name, .PPro_ID = Guid.NewGuid(), .ChangeFoodRuleDataset = dataset}
        dataset.cChangeFoodRuleList.Add(result)
        Return result
    End Function

    <Fact>
    Public Sub ARuleNeedsANameThatNoOtherRuleHasAndAProfile()
        Dim dataset As New cChangeFoodRuleDatasetEntity()
        Dim first = Rule("Infant at 6 months", dataset)
        Assert.Empty(Errors(first))

        ' Duplicate names match ignoring case and surrounding spaces, and the parameter is the
        ' trimmed name.
        Assert.Equal({"9102(infant AT 6 months)"}, Errors(Rule(" infant AT 6 months", dataset)))
        ' A whitespace-only name counts as missing (9101), not as a duplicate.
        Assert.Equal({"9101()"}, Errors(Rule("  ", dataset)))
        first.PPro_ID = Guid.Empty
        ' The first rule now also reports a duplicate under its own name, then 9103 for the empty
        ' profile.
        Assert.Equal({"9102(Infant at 6 months)", "9103()"}, Errors(first))
    End Sub

    <Fact>
    Public Sub AFoodRowNeedsItsFoodItemNamedByDeliveryTypeAndItsChangeType()
        Dim row As New cChangeFoodRuleProdContainer(True, Guid.NewGuid()) With {.ChangeTypeCd = " "}
        ' With no delivery type the missing item is labelled "Food Item", and a blank change type
        ' counts as missing.
        Assert.Equal({"9104(Food Item)", "9105()"}, Errors(row))
        row.StateFoodDeliveryType = "EBT"
        row.ChangeTypeCd = "ADD"
        Assert.Equal({"9104(Category / Subcategory)"}, Errors(row))
    End Sub

    ''' <summary>
    ''' Each case fails once with the step it needed: PAPER always uses 1 and ignores the issuance
    ''' code, as does EBT with a blank code, and 1000 and -1 also fail.
    ''' </summary>
    <Theory>
    <InlineData("PAPER", "HUND", "1.5", "1")>
    <InlineData("PAPER", "", "1000", "1")>
    <InlineData("PAPER", "", "-1", "1")>
    <InlineData("EBT", "", "0.5", "1")>
    <InlineData("EBT", "HUND", "1.255", "0.01")>
    <InlineData("EBT", "QRTR", "1.3", "0.25")>
    <InlineData("EBT", "TENS", "1.15", "0.1")>
    <InlineData("EBT", "HALF", "1.25", "0.5")>
    Public Sub AQuantityMustFitTheIssuanceCodeWhichCountsOnlyForEbt(ByVal delivery As String, ByVal issuance As String, ByVal quantity As String, ByVal stepSize As String)
        Dim row As New cChangeFoodRuleProdContainer(True, Guid.NewGuid()) With {.PCon_ID = Guid.NewGuid(), .ChangeTypeCd = "ADD",
            .StateFoodDeliveryType = delivery, .DecimalBasedIssuanceCd = issuance, .DisplayQuantity = Decimal.Parse(quantity, Globalization.CultureInfo.InvariantCulture)}
        Assert.Equal({"9106(" & row.DisplayQuantity & "," & Decimal.Parse(stepSize, Globalization.CultureInfo.InvariantCulture) & ")"}, Errors(row))
        ' The quantity divided by itself and rounded gives 1, so each case becomes 999, a whole
        ' number that every step divides.
        row.DisplayQuantity = Decimal.Round(row.DisplayQuantity / row.DisplayQuantity) * 999
        Assert.Empty(Errors(row))
    End Sub
End Class
