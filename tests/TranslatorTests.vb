Imports TALMEBEX.FoodManagement.ChangeFoodRule.EntityTranslators
Imports TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Library.EntityTranslators
Imports TALMEBEX.LoginController.Services
Imports TALMEBEX.Services.FoodManagement.BusinessObjects
Imports Xunit

''' <summary>The six entity translators, both ways (job 13).</summary>
Public Class TranslatorTests
    ''' <summary>
    ''' Fixed id that the translators stamp on new and changed records. The second test expects the
    ''' login service to report this same id when no id is passed in.
    ''' </summary>
    Private Shared ReadOnly SignedIn As New Guid(1, 0, 0, New Byte(7) {})
    ''' <summary>
    ''' Fixed id for stamps that count as already stored. It is the key in the name dictionaries, so
    ''' loading resolves the modifying user's name from it.
    ''' </summary>
    Private Shared ReadOnly Other As New Guid(3, 0, 0, New Byte(7) {})
    ''' <summary>
    ''' UTC kind matters: the load assertions compare against its local-time conversion, and later
    ''' assertions require unchanged stamps to come back exactly equal.
    ''' </summary>
    Private Shared ReadOnly Modified As New DateTime(2026, 10, 2, 14, 30, 0, DateTimeKind.Utc)
    ''' <summary>
    ''' Per-test lower bound for timestamps the translators set while saving, because xUnit builds a
    ''' new instance for each test.
    ''' </summary>
    Private ReadOnly _started As DateTime = DateTime.UtcNow

    ''' <summary>
    ''' Gives a server record a fresh ID and the Other/Modified audit stamps, so assertions can tell
    ''' preserved stamps from ones the save added.
    ''' </summary>
    Private Shared Function Stamped(Of T As BusinessObject)(ByVal record As T) As T
        record.ID = Guid.NewGuid()
        record.ModifyStfpID = Other
        record.InsertStfpID = Other
        record.ModifyDt = Modified
        record.InsertDt = Modified
        Return record
    End Function

    ''' <summary>
    ''' Server dataset with one rule holding one container row of quantity 1.5, both stamped, used
    ''' by both rule tests.
    ''' </summary>
    Private Shared Function Rules() As ChangeFoodRuleDatasetEntity
        Dim row = Stamped(New ChangeFoodRuleProdContainer With {.PCon_ID = Guid.NewGuid(), .ChangeTypeCd = "ADD", .Quantity = 1.5D})
        Return New ChangeFoodRuleDatasetEntity With {.ChangeFoodRuleList = {Stamped(New TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRule With {
            .Name = "Rule", .PPro_ID = Guid.NewGuid(), .ChangeFoodRuleProdContainerList = {row}})}}
    End Function

    <Fact>
    Public Sub RulesLoadWithNamesAndLocalDatesAndSaveWithStampsForNewAndChangedRecordsOnly()
        Dim session = Guid.NewGuid()
        Dim translator As New EntityTranslatorService()
        ' Explicit session, user id and name map replace the login lookups exercised in the next
        ' test; the container translator gets an empty map because its rows are not checked for
        ' names.
        translator.RegisterEntityTranslator(New ChangeFoodRuleDatasetTranslator(session))
        translator.RegisterEntityTranslator(New ChangeFoodRuleTranslator(SignedIn, New Dictionary(Of Guid, String) From {{Other, "Kim Brown"}}))
        translator.RegisterEntityTranslator(New ChangeFoodRuleProdContainerTranslator(SignedIn, New Dictionary(Of Guid, String)))

        ' Load direction: the name comes from the dictionary, and both local date forms come from
        ' the UTC stamp.
        Dim rule = translator.Translate(Of cChangeFoodRuleDatasetEntity)(Rules()).cChangeFoodRuleList.Single()
        Assert.Equal("Kim Brown", rule.ModifiedUserName)
        Assert.Equal(Modified.ToLocalTime(), rule.LocalModifiedDt)
        Assert.Equal(Modified.ToLocalTime().ToString("MM/dd/yyyy HH:mm"), rule.LocalModifiedDate)
        Assert.Equal(1.5D, rule.cChangeFoodRuleProdContainerList.Single().DisplayQuantity)
        ' Freshly translated records must start unflagged, otherwise the save below would restamp
        ' everything.
        Assert.False(rule.isChanged OrElse rule.cChangeFoodRuleProdContainerList.Single().isChanged)

        ' Editing a loaded row is what flags it changed but not new, as the assertion on the saved
        ' row shows.
        rule.cChangeFoodRuleProdContainerList.Single().DisplayQuantity = 2D
        ' Constructed with True and the parent ID, the row reaches the server flagged new and
        ' carrying the rule's ID as CFRu_ID.
        rule.cChangeFoodRuleProdContainerList.Add(New cChangeFoodRuleProdContainer(True, rule.ID))
        Dim dataset = New cChangeFoodRuleDatasetEntity With {.cChangeFoodRuleList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cChangeFoodRule)({rule})}
        Dim saved = translator.Translate(Of ChangeFoodRuleDatasetEntity)(dataset)

        Assert.Equal(session, saved.SessionID)
        Dim savedRule = saved.ChangeFoodRuleList.Single()
        ' The rule itself was not edited, so both stamps stay as loaded rather than being replaced
        ' with SignedIn.
        Assert.Equal({Other, Other}, {savedRule.ModifyStfpID, savedRule.InsertStfpID})
        Assert.Equal(Modified, savedRule.ModifyDt)
        Dim changed = savedRule.ChangeFoodRuleProdContainerList(0)
        Assert.Equal({True, False}, {changed.isChanged, changed.isNew})
        ' A changed row gets the signed-in id and the current time as its modify stamp, while its
        ' insert stamp survives.
        Assert.Equal({SignedIn, Other}, {changed.ModifyStfpID, changed.InsertStfpID})
        Assert.InRange(changed.ModifyDt, _started, DateTime.UtcNow)
        Assert.Equal(Modified, changed.InsertDt)
        Dim added = savedRule.ChangeFoodRuleProdContainerList(1)
        Assert.True(added.isNew)
        ' A new row gets the signed-in id in both stamps and a current insert time.
        Assert.Equal({SignedIn, SignedIn}, {added.ModifyStfpID, added.InsertStfpID})
        Assert.InRange(added.InsertDt, _started, DateTime.UtcNow)
        Assert.Equal(rule.ID, added.CFRu_ID)
    End Sub

    <Fact>
    Public Sub TranslatorsBuiltWithoutIdsAskTheLoginService()
        ' Parameterless constructors make the translators fetch the session, user id and user
        ' names themselves, which the assertions below check against LoginService.
        Dim translator As New EntityTranslatorService()
        translator.RegisterEntityTranslator(New ChangeFoodRuleDatasetTranslator())
        translator.RegisterEntityTranslator(New ChangeFoodRuleTranslator())
        translator.RegisterEntityTranslator(New ChangeFoodRuleProdContainerTranslator())

        Dim client = translator.Translate(Of cChangeFoodRuleDatasetEntity)(Rules())
        Assert.Equal("Kim Brown", client.cChangeFoodRuleList.Single().ModifiedUserName)
        client.cChangeFoodRuleList.Add(New cChangeFoodRule(True) With {.Name = "New"})
        Dim saved = translator.Translate(Of ChangeFoodRuleDatasetEntity)(client)

        Assert.Equal(New LoginService().GetSessionID(), saved.SessionID)
        Assert.Equal(SignedIn, saved.ChangeFoodRuleList(1).InsertStfpID)
    End Sub

    <Fact>
    Public Sub ParticipantProfilesAndTheirPrescriptionLinksMapBothWays()
        Dim translator As New EntityTranslatorService()
        translator.RegisterEntityTranslator(New ParticipantProfilesDatasetTranslator(Guid.NewGuid()))
        translator.RegisterEntityTranslator(New ParticipantProfileTranslator(SignedIn, New Dictionary(Of Guid, String) From {{Other, "Kim Brown"}}))
        translator.RegisterEntityTranslator(New ModRXPartProfileTranslator(SignedIn, New Dictionary(Of Guid, String)))
        ' Same round trip for profiles, with one stamped prescription link as the child list.
        Dim profile = Stamped(New ParticipantProfile With {.ParticipantTypeCd = "I", .BFLevelCd = "FULL", .Status = "A",
            .ModRXPartProfileList = {Stamped(New ModRXPartProfile With {.MRx_ID = Guid.NewGuid()})}})

        Dim client = translator.Translate(Of cParticipantProfilesDatasetEntity)(New ParticipantProfilesDatasetEntity With {.ParticipantProfileList = {profile}}).cParticipantProfileList.Single()
        Assert.Equal({"I", "FULL", "Kim Brown"}, {client.ParticipantTypeCd, client.BFLevelCd, client.ModifiedUserName})
        Assert.Equal(profile.ModRXPartProfileList(0).MRx_ID, client.cModRXPartProfileList.Single().MRx_ID)

        ' Changing a field flags the profile changed; the new link sets isNew itself instead of
        ' using a constructor flag.
        client.Status = "I"
        client.cModRXPartProfileList.Add(New cModRXPartProfile With {.isNew = True, .PPro_ID = client.ID})
        Dim saved = translator.Translate(Of ParticipantProfilesDatasetEntity)(New cParticipantProfilesDatasetEntity With {
            .cParticipantProfileList = New Infrastructure.Interface.BusinessEntities.ClientList(Of cParticipantProfile)({client})}).ParticipantProfileList.Single()
        Assert.Equal({True, False}, {saved.isChanged, saved.isNew})
        Assert.Equal({SignedIn, Other}, {saved.ModifyStfpID, saved.InsertStfpID})
        Assert.Equal(SignedIn, saved.ModRXPartProfileList(1).InsertStfpID)
        ' The untouched link keeps its loaded insert time, while the added one at index 1 gets the
        ' signed-in id.
        Assert.Equal(Modified, saved.ModRXPartProfileList(0).InsertDt)
    End Sub
End Class
