Imports System.Reflection
Imports System.Windows.Forms
Imports TALMEBEX.FoodManagement.ChangeFoodRule
Imports TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities
Imports Xunit

''' <summary>Browsing, adding, editing, food rows, deleting and security on the screen (jobs 3-8, 11).</summary>
Public Class EditingTests
    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so every test starts its own shell
    ''' on freshly read sample data and opens the screen once before it runs.
    ''' </summary>
    Private ReadOnly _harness As ShellHarness
    Private ReadOnly _view As ChangeFoodRuleView

    Public Sub New()
        _harness = New ShellHarness()
        _view = _harness.OpenScreen()
    End Sub

    ''' <summary>
    ''' Names are read from the binding source, so they come in the order the screen lists the
    ''' rules; the delete test uses this to check that a deleted rule no longer appears.
    ''' </summary>
    Private Function RuleNames() As IEnumerable(Of String)
        Return _view.bsChangeFoodRule.Cast(Of cChangeFoodRule)().Select(Function(r) r.Name)
    End Function

    <Fact>
    Public Sub NextPreviousAndTheComboMoveBetweenRulesAndTheFieldsFollow()
        ' The test checks that the navigator's combo always shows the same rule as the name box.
        Dim combo = ShellHarness.Navigator(_view).cboNavigator
        ' The screen opens on the first sorted rule, so one Next lands on the second one;
        ' Rows(1).Cells(0) is the display text of that rule's second food row.
        _harness.Click("Next >")
        Assert.Equal("Infant at 6 months", _view.txtChangeRuleName.Text)
        Assert.Equal("Infant at 6 months", combo.Text)
        Assert.Equal("Infant - BF Partially Breastfed", _view.cboProfile.Text)
        Assert.Equal("Infant formula, powder 12.5 oz", _view.grdFoods.Rows(1).Cells(0).FormattedValue)

        ' Each Next and Previous leaves the combo on the rule it moved to.
        For Each buttonAndRule As String() In {New String() {"Next >", "Mother stops breastfeeding"},
                                               New String() {"< Prev", "Infant at 6 months"},
                                               New String() {"< Prev", "Cereal for fully breastfed infants"}}
            _harness.Click(buttonAndRule(0))
            Assert.Equal(buttonAndRule(1), _view.txtChangeRuleName.Text)
            Assert.Equal(buttonAndRule(1), combo.Text)
        Next

        ' This sets the combo directly instead of using the buttons; DoEvents lets queued window
        ' messages run before the fields are read back.
        combo.SelectedIndex = 1
        Application.DoEvents()
        Assert.Equal("Infant at 6 months", _view.txtChangeRuleName.Text)
        Assert.Equal("Infant - BF Partially Breastfed", _view.cboProfile.Text)
    End Sub

    <Fact>
    Public Sub AddCreatesAnUnlockedNewRuleOfferingOnlyActiveProfilesAndLocksNavigationUntilValid()
        ' The rule list started with 3 entries, so a count of 4 shows that the new rule was added
        ' to the same binding source.
        _harness.Click("Add")

        Assert.True(_view.CurrentBoundItem.isNew)
        Assert.Equal(4, _view.bsChangeFoodRule.Count)
        Assert.False(_view.txtChangeRuleName.ReadOnly)
        ' A fresh rule has no name and no profile, so validation publishes both messages in this
        ' order; Messages.Texts holds the list from the latest ShowMessages.
        Assert.Equal({"Change Rule Name is required.", "Arrive at Profile is required."}, _harness.Messages.Texts)
        Assert.False(ShellHarness.Navigator(_view).EnableNavigation)
        ' The offered profiles are read from the combo's DataSource, and the two asserts check
        ' that none has a Status other than "A" and that exactly 6 are offered.
        Dim offered = CType(_view.cboProfile.DataSource, IEnumerable(Of cParticipantProfile))
        Assert.DoesNotContain(offered, Function(p) p.Status <> "A")
        Assert.Equal(6, offered.Count())

        ' Focus moves into the profile combo before its index is set, then SetFocus moves it away,
        ' as a user would; DoEvents lets the events this raises run before the checks.
        _view.txtChangeRuleName.Text = "New rule"
        _view.cboProfile.Focus()
        _view.cboProfile.SelectedIndex = 0
        _view.SetFocus()
        Application.DoEvents()
        ' An empty list means the last publish carried no errors, because Texts is replaced on
        ' each publish rather than appended to.
        Assert.Empty(_harness.Messages.Texts)
        Assert.True(ShellHarness.Navigator(_view).EnableNavigation)
    End Sub

    <Fact>
    Public Sub EditUnlocksTheRuleAndADuplicateNameIsReportedAndLocksNavigation()
        _harness.Click("Edit")
        Assert.False(_view.txtChangeRuleName.ReadOnly)
        Assert.False(_view.grdFoods.ReadOnly)
        Assert.Equal("*Change Rule Name", _view.lblRuleName.Text)
        Assert.True(_view.btnAddRow.Enabled)

        ' The typed name differs from an existing rule only in case and a trailing space; the
        ' expected message quotes it trimmed, so the duplicate check ignores both.
        _view.txtChangeRuleName.Text = "infant at 6 months "
        _view.SetFocus()
        Application.DoEvents()
        Assert.Equal({"Change Rule Name 'infant at 6 months' is already used by another rule."}, _harness.Messages.Texts)
        Assert.False(ShellHarness.Navigator(_view).EnableNavigation)
    End Sub

    <Fact>
    Public Sub AddRowEditsTheNewRowsFoodItemFromActiveContainersAndRemoveRowQueuesIt()
        ' The first rule has 2 food rows, so after Edit, Add Row makes it 3 and leaves the new
        ' row's food cell open in its combo editor.
        _harness.Click("Edit")
        _harness.Click("Add Row")

        Assert.Equal(3, _view.grdFoods.RowCount)
        Assert.True(_view.CurrentBoundFood.isNew)
        Assert.True(_view.grdFoods.IsCurrentCellInEditMode)
        ' The editor's DataSource is read to check the count of food items offered for the new
        ' row.
        Dim offered = CType(CType(_view.grdFoods.EditingControl, ComboBox).DataSource, IEnumerable(Of FoodRuleController.Interface.BusinessEntities.cProdContainerReadOnly))
        Assert.Equal(6, offered.Count())
        Assert.Equal({"Food Item is required.", "Change Type is required."}, _harness.Messages.Texts)

        ' A reference to the new row is kept so the test can find it in the deleted list once it
        ' has left the grid.
        Dim row = _view.CurrentBoundFood
        ' Answering clicks Yes on the confirmation box and returns the box's text.
        Assert.Equal("Are you sure you want to delete this Food Item?", ShellHarness.Answering("Yes", Sub() _harness.Click("Remove Row")))
        Assert.Equal(2, _view.grdFoods.RowCount)
        ' Even a row that was never saved goes into the deleted list;
        ' ARowAddedAndRemovedBeforeSavingIsIgnored checks that Save sends nothing for it.
        Assert.Contains(row, _view.CurrentBoundItem.cChangeFoodRuleProdContainerDeletedList)
    End Sub

    <Fact>
    Public Sub ChoosingAFoodItemIssuedOtherwiseResetsTheQuantityAndTheEditorFollowsTheIssuanceCode()
        _harness.Click("Edit")
        ' Opening and leaving the juice row's food item keeps it.
        _view.grdFoods.CurrentCell = _view.grdFoods.Rows(1).Cells(0)
        ' Entering and ending the edit without picking anything must not clear the food item.
        _view.grdFoods.BeginEdit(True)
        _view.grdFoods.EndEdit()
        Assert.Equal("Juice, 64 oz", _view.grdFoods.Rows(1).Cells(0).FormattedValue)
        ' Row 0 is cereal (HALF); choosing milk (HUND) resets its quantity of 2 to 0.
        _view.grdFoods.CurrentCell = _view.grdFoods.Rows(0).Cells(0)
        _view.grdFoods.BeginEdit(True)
        ' This is the Guid that SampleData.Id builds for file id 1, made the same way here.
        CType(_view.grdFoods.EditingControl, ComboBox).SelectedValue = New Guid(1, 0, 0, New Byte(7) {})
        _view.grdFoods.EndEdit()
        Assert.Equal(0D, _view.CurrentBoundFood.DisplayQuantity)
        Assert.Equal("HUND", _view.CurrentBoundFood.DecimalBasedIssuanceCd)

        ' Column 2 is the quantity, and its editor is a TextBox.
        _view.grdFoods.CurrentCell = _view.grdFoods.Rows(0).Cells(2)
        _view.grdFoods.BeginEdit(True)
        Dim editor = CType(_view.grdFoods.EditingControl, TextBox)
        editor.Text = "12.3"
        editor.SelectionStart = 4
        ' Typing returns True when the key was refused: after "12.3" with the caret at the end, a
        ' digit is accepted and a letter is refused.
        Assert.False(Typing(editor, "4"c))
        Assert.True(Typing(editor, "x"c))
        editor.Text = "123"
        editor.SelectionStart = 0
        ' With "123" and the caret at the start, a "9" would give four digits before any point,
        ' and the editor refuses it.
        Assert.True(Typing(editor, "9"c))
        _view.grdFoods.EndEdit()
        ' Typing only raises KeyPress and never inserts the key, so the text stays "123" and it is
        ' committed as 123.
        Assert.Equal(123D, _view.CurrentBoundFood.DisplayQuantity)
        ' A blank quantity becomes 0.
        _view.grdFoods.BeginEdit(True)
        ' Whitespace stands in for a cleared cell.
        _view.grdFoods.EditingControl.Text = " "
        _view.grdFoods.EndEdit()
        Assert.Equal(0D, _view.CurrentBoundFood.DisplayQuantity)
    End Sub

    ''' <summary>Types one key into the box; returns whether the box refused it.</summary>
    Private Shared Function Typing(ByVal box As TextBox, ByVal key As Char) As Boolean
        Dim e As New KeyPressEventArgs(key)
        ' Control.OnKeyPress is protected, so it is called through reflection; this runs the box's
        ' KeyPress handlers as a real keystroke would.
        GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(box, {e})
        ' Handled set to True by a handler means the key was rejected.
        Return e.Handled
    End Function

    <Fact>
    Public Sub TheSameFoodItemTwiceIsReported()
        _harness.Click("Edit")
        ' The second row's food item is set straight on the entity, bypassing the grid; the
        ' asserts show that the duplicate is still reported and navigation is locked.
        _view.CurrentBoundItem.cChangeFoodRuleProdContainerList(1).PCon_ID = _view.CurrentBoundItem.cChangeFoodRuleProdContainerList(0).PCon_ID
        Application.DoEvents()
        Assert.Contains("Food Item may appear only once in a change food rule.", _harness.Messages.Texts)
        Assert.False(ShellHarness.Navigator(_view).EnableNavigation)
    End Sub

    <Fact>
    Public Sub DeleteAsksAndOnYesQueuesTheSavedRuleWhileNoKeepsIt()
        ' Answering No must leave all 3 rules in the list.
        Assert.Equal("Are you sure you want to delete this Change Food Rule?", ShellHarness.Answering("No", Sub() _harness.Click("Delete")))
        Assert.Equal(3, _view.bsChangeFoodRule.Count)

        Dim rule = _view.CurrentBoundItem
        ' On Yes the rule leaves the binding source and is queued in the presenter's deleted list,
        ' ready for Save.
        ShellHarness.Answering("Yes", Sub() _harness.Click("Delete"))
        Assert.DoesNotContain(rule.Name, RuleNames())
        Assert.Equal({rule}, ShellHarness.Presenter(_view).ChangeFoodRuleData.cChangeFoodRuleDeletedList)
    End Sub
    <Fact>
    Public Sub WithoutEditAndDeleteRightsOnlyAddIsOfferedAndTheGridStaysLocked()
        ' Data replaces every sample line that starts with "Permission|" by this one record, so
        ' the only permission gives Y, N, N, which the asserts show as Add, Edit and Delete.
        Dim view = New ShellHarness(ShellHarness.Data("Permission|", "Permission|Change Food Rule|Y|N|N")).OpenScreen()
        Dim navigator = ShellHarness.Navigator(view)
        Assert.Equal({True, False, False}, {navigator.NavigatorAddIsEnabled, navigator.NavigatorEditIsEnabled, navigator.NavigatorDeleteIsEnabled})

        ' Forcing Edit on and unlocking the grid from outside does not last: without the edit
        ' right the grid returns to read-only.
        navigator.NavigatorEditIsEnabled = True
        view.grdFoods.ReadOnly = False
        Assert.True(view.grdFoods.ReadOnly)
    End Sub

    <Fact>
    Public Sub WithoutAnyPermissionNothingIsOffered()
        ' An empty replacement removes every Permission record, since SampleData skips blank
        ' lines.
        Dim navigator = ShellHarness.Navigator(New ShellHarness(ShellHarness.Data("Permission|", "")).OpenScreen())
        Assert.Equal({False, False, False}, {navigator.NavigatorAddIsEnabled, navigator.NavigatorEditIsEnabled, navigator.NavigatorDeleteIsEnabled})
    End Sub
End Class
