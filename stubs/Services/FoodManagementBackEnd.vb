' Stand-in for the food-management back end behind IFoodManagementProxyService: it starts from the
' sample data's rules, rows and participant profiles, and keeps what is saved in memory for the
' life of the program.
Imports System.Globalization
Imports TALMEBEX.FoodManagement.FoodManagementProxyService
Imports TALMEBEX.Services.FoodManagement.BusinessObjects

Namespace TALMEBEX.Stubs

    ''' <summary>
    ''' Records: Rule|id|name|profile id|staff id|modified (UTC),
    ''' Row|id|rule id|container id|change type|quantity|staff id|modified (UTC) and
    ''' Profile|id|participant type|BF level|min age|max age|status|food package switch (Y).
    ''' </summary>
    Public Class FoodManagementBackEnd
        Implements IFoodManagementProxyService
        Private ReadOnly _rules As New List(Of ChangeFoodRule)
        Private ReadOnly _profiles As New List(Of ParticipantProfile)

        Public Sub New(ByVal data As SampleData)
            For Each r As String() In data.Records("Rule")
                Dim rule As New ChangeFoodRule With {.ID = SampleData.Id(r(0)), .Name = r(1), .PPro_ID = SampleData.Id(r(2))}
                Stamp(rule, r(3), r(4))
                rule.ChangeFoodRuleProdContainerList = (From f In data.Records("Row") Where f(1) = r(0) Select Stamp(New ChangeFoodRuleProdContainer With {
                    .ID = SampleData.Id(f(0)), .CFRu_ID = rule.ID, .PCon_ID = SampleData.Id(f(2)), .ChangeTypeCd = f(3),
                    .Quantity = Decimal.Parse(f(4), CultureInfo.InvariantCulture)}, f(5), f(6))).ToArray()
                _rules.Add(rule)
            Next
            For Each p As String() In data.Records("Profile")
                _profiles.Add(Stamp(New ParticipantProfile With {.ID = SampleData.Id(p(0)), .ParticipantTypeCd = p(1), .BFLevelCd = p(2),
                    .MinAgeMoNr = Integer.Parse(p(3)), .MaxAgeMoNr = Integer.Parse(p(4)), .Status = p(5), .FoodPackageSwitchIn = SampleData.Flag(p(6)),
                    .HasChangeFoodRule = _rules.Exists(Function(rule) rule.PPro_ID = SampleData.Id(p(0)))}, "1", "2026-01-05T12:00:00"))
            Next
        End Sub

        Private Shared Function Stamp(Of T As BusinessObject)(ByVal record As T, ByVal staffId As String, ByVal modified As String) As T
            record.ModifyStfpID = SampleData.Id(staffId)
            record.InsertStfpID = record.ModifyStfpID
            record.ModifyDt = SampleData.UtcDate(modified)
            record.InsertDt = record.ModifyDt
            Return record
        End Function

        Public Function GetChangeFoodRules() As ChangeFoodRuleDatasetEntity Implements IFoodManagementProxyService.GetChangeFoodRules
            Return New ChangeFoodRuleDatasetEntity With {.ChangeFoodRuleList = _rules.ToArray()}
        End Function

        Public Function GetParticipantProfiles() As ParticipantProfilesDatasetEntity Implements IFoodManagementProxyService.GetParticipantProfiles
            Return New ParticipantProfilesDatasetEntity With {.ParticipantProfileList = _profiles.ToArray()}
        End Function

        ''' <summary>
        ''' Deletes the deleted rules, then adds the new rules and takes the changes of the changed
        ''' ones; inside each rule, deletes the deleted rows (a row never saved is not there to
        ''' delete), adds the new rows and replaces the changed ones.
        ''' </summary>
        Public Function SaveChangeFoodRules(ByVal dataset As ChangeFoodRuleDatasetEntity) As ChangeFoodRuleDatasetEntity Implements IFoodManagementProxyService.SaveChangeFoodRules
            For Each deleted As ChangeFoodRule In dataset.ChangeFoodRuleDeletedList
                _rules.RemoveAll(Function(rule) rule.ID = deleted.ID)
            Next
            For Each rule As ChangeFoodRule In dataset.ChangeFoodRuleList
                Dim saved As ChangeFoodRule = _rules.Find(Function(r) r.ID = rule.ID)
                If saved Is Nothing Then
                    saved = New ChangeFoodRule With {.ID = rule.ID}
                    _rules.Add(saved)
                End If
                If rule.isNew OrElse rule.isChanged Then
                    saved.Name = rule.Name
                    saved.PPro_ID = rule.PPro_ID
                    saved.InsertStfpID = rule.InsertStfpID
                    saved.InsertDt = rule.InsertDt
                    saved.ModifyStfpID = rule.ModifyStfpID
                    saved.ModifyDt = rule.ModifyDt
                End If
                Dim rows As List(Of ChangeFoodRuleProdContainer) = saved.ChangeFoodRuleProdContainerList.ToList()
                For Each deleted As ChangeFoodRuleProdContainer In rule.ChangeFoodRuleProdContainerDeletedList
                    rows.RemoveAll(Function(row) row.ID = deleted.ID)
                Next
                For Each row As ChangeFoodRuleProdContainer In rule.ChangeFoodRuleProdContainerList
                    If row.isNew OrElse row.isChanged Then
                        rows.RemoveAll(Function(r) r.ID = row.ID)
                        row.isNew = False
                        row.isChanged = False
                        rows.Add(row)
                    End If
                Next
                saved.ChangeFoodRuleProdContainerList = rows.ToArray()
            Next
            Return GetChangeFoodRules()
        End Function
    End Class

End Namespace
