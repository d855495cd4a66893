Imports System.Windows.Forms
Imports TALMEBEX.FoodManagement.ChangeFoodRule
Imports TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities
Imports TALMEBEX.FoodManagement.FoodManagementProxyService
Imports TALMEBEX.Infrastructure.Interface
Imports Xunit

''' <summary>Saving and closing the screen (jobs 9 and 10).</summary>
Public Class SaveAndCloseTests
    ''' <summary>
    ''' This initializer runs once per test, before the constructor, so each test gets its own shell
    ''' and back end.
    ''' </summary>
    Private ReadOnly _harness As New ShellHarness()
    ''' <summary>
    ''' The field is not ReadOnly because the save test reopens the screen and stores the new view.
    ''' </summary>
    Private _view As ChangeFoodRuleView

    Public Sub New()
        _view = _harness.OpenScreen()
    End Sub

    Private ReadOnly Property SavedRules() As TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRule()
        Get
            ' The rules are read from the proxy service itself, bypassing the screen, so this
            ' shows what the back end holds after a Save.
            Return _harness.Shell.RootWorkItem.Services.Get(Of IFoodManagementProxyService)().GetChangeFoodRules().ChangeFoodRuleList
        End Get
    End Property

    ''' <summary>Edits a cell of the current food row: picks the item at index, or types the text.</summary>
    Private Sub EditCell(ByVal column As Integer, ByVal value As Object)
        ' EditCell works on the grid's current row and assumes that an Integer goes to a column
        ' whose editor is a ComboBox.
        _view.grdFoods.CurrentCell = _view.grdFoods.CurrentRow.Cells(column)
        _view.grdFoods.BeginEdit(True)
        If TypeOf value Is Integer Then
            CType(_view.grdFoods.EditingControl, ComboBox).SelectedIndex = CInt(value)
        Else
            _view.grdFoods.EditingControl.Text = CStr(value)
        End If
        _view.grdFoods.EndEdit()
    End Sub

    Private Function Close(ByVal answer As String) As EventArgs(Of Boolean)
        ' The args start True, and the screen sets Data to False if it stays open.
        Dim args As New EventArgs(Of Boolean)(True)
        ' If no box appears, Answering clicks nothing and the answer goes unused.
        ShellHarness.Answering(answer, Sub() _harness.Fire("CloseYourView", args))
        Return args
    End Function

    <Fact>
    Public Sub SaveSendsNewChangedAndDeletedRulesAndRowsThenShowsTheSavedRuleReadOnly()
        ' Index 2 is the third sorted rule; after it is deleted, the asserts below show that Edit
        ' works on "Infant at 6 months".
        ShellHarness.Navigator(_view).cboNavigator.SelectedIndex = 2
        ShellHarness.Answering("Yes", Sub() _harness.Click("Delete"))
        _harness.Click("Edit")
        ' This sets the current food row's quantity to 3, which the last back-end assert reads
        ' back as that rule's largest quantity.
        EditCell(2, "3")
        _harness.Click("Add")
        _view.txtChangeRuleName.Text = "Child at 12 months"
        _view.cboProfile.Focus()
        ' Index 5 is the last of the 6 active profiles offered to a new rule.
        _view.cboProfile.SelectedIndex = 5
        _view.SetFocus()
        ' Each pass adds a row, picks the food item at index 1 or 3, picks the first change type
        ' and sets quantity 2.
        For Each food As Integer In {1, 3}
            _harness.Click("Add Row")
            EditCell(0, food)
            EditCell(1, 0)
            EditCell(2, "2")
        Next
        Assert.Empty(_harness.Messages.Texts)
        Assert.True(ShellHarness.Presenter(_view).ChangeFoodRuleData.CheckIfSaveNeeded())

        _harness.Click("Save")

        ' The first status recorded comes before Save and is skipped; Save then publishes its
        ' progress text followed by "Ready".
        Assert.Equal({"Saving Change Food Rule Changes...", "Ready"}, _harness.Messages.Statuses.Skip(1))
        Assert.True(_view.txtChangeRuleName.ReadOnly)
        Assert.Equal("Child at 12 months", _view.CurrentBoundItem.Name)
        Assert.Equal("Pat Jones", _view.CurrentBoundItem.AllModifiedUser)
        Assert.False(ShellHarness.Presenter(_view).ChangeFoodRuleData.CheckIfSaveNeeded())
        Dim saved = SavedRules.ToDictionary(Function(r) r.Name)
        ' The names are sorted before comparing because the order the back end returns them in is
        ' not what is being tested.
        Assert.Equal({"Cereal for fully breastfed infants", "Child at 12 months", "Infant at 6 months"}, saved.Keys.OrderBy(Function(n) n))
        Assert.Equal({2D, 2D}, saved("Child at 12 months").ChangeFoodRuleProdContainerList.Select(Function(f) f.Quantity))
        Assert.Equal(3D, saved("Infant at 6 months").ChangeFoodRuleProdContainerList.Max(Function(f) f.Quantity))

        ' With nothing left to save, the screen closes; reopening it reloads from the back end,
        ' which proves the saved rules persisted.
        Assert.True(Close("Yes").Data)
        _view = _harness.OpenScreen()
        Assert.Equal({"Cereal for fully breastfed infants", "Child at 12 months", "Infant at 6 months"}, _view.bsChangeFoodRule.Cast(Of cChangeFoodRule)().Select(Function(r) r.Name))
    End Sub

    <Fact>
    Public Sub SaveIsRefusedWhileValidationLeftErrors()
        _harness.Click("Edit")
        _view.txtChangeRuleName.Text = ""
        _view.SetFocus()

        ' Save with validation errors shows each error followed by a line break, sends nothing to
        ' the back end and leaves the rule editable.
        Assert.Equal("Change Rule Name is required." & Environment.NewLine, ShellHarness.Answering("OK", Sub() _harness.Click("Save")))
        Assert.Contains(SavedRules, Function(r) r.Name = "Cereal for fully breastfed infants")
        Assert.False(_view.txtChangeRuleName.ReadOnly)
    End Sub

    <Fact>
    Public Sub ARowAddedAndRemovedBeforeSavingIsIgnored()
        _harness.Click("Edit")
        _harness.Click("Add Row")
        ShellHarness.Answering("Yes", Sub() _harness.Click("Remove Row"))
        _harness.Click("Save")

        ' The row added and then removed before Save never reaches the back end, so the rule still
        ' has its 2 rows.
        Assert.Equal(2, SavedRules.First(Function(r) r.Name = "Cereal for fully breastfed infants").ChangeFoodRuleProdContainerList.Length)
    End Sub

    <Fact>
    Public Sub OnlyChangesOfSavedValuesNeedSaving()
        Dim data = ShellHarness.Presenter(_view).ChangeFoodRuleData
        Assert.False(data.CheckIfSaveNeeded())
        ' The change is made on the entity directly; altering a loaded value is enough to make a
        ' save needed.
        data.cChangeFoodRuleList(0).cChangeFoodRuleProdContainerList(0).ChangeTypeCd = "REM"
        Assert.True(data.CheckIfSaveNeeded())
    End Sub

    <Fact>
    Public Sub WithoutChangesTheScreenClosesAndItsPresenterGetsNoMoreTopics()
        ' With no changes, CloseYourView closes the screen without asking, removes it from the
        ' shell and disposes it.
        Assert.True(Close("Yes").Data)
        Assert.Null(_harness.View)
        Assert.True(_view.IsDisposed)
        ' With no screen subscribed, no handler resets the args, so they stay True and no box
        ' appears; a new screen still opens afterwards.
        Assert.True(Close("Cancel").Data)
        Assert.NotNull(_harness.OpenScreen())
    End Sub

    <Fact>
    Public Sub WithChangesCancelStaysAndReselectsTheNodeWhileNoClosesAndClearsTheMessages()
        _harness.Click("Edit")
        _view.txtChangeRuleName.Text = ""
        _view.SetFocus()
        Dim args As New EventArgs(Of Boolean)(True)

        ' The shell's "Close" topic, used when the main window closes, asks about unsaved changes;
        ' Cancel sets Data to False and keeps the screen.
        Assert.Equal("There are unsaved changes. Do you want to save them?", ShellHarness.Answering("Cancel", Sub() _harness.Fire("Close", args)))
        Assert.False(args.Data)
        Assert.Same(_view, _harness.View)
        ' After a Cancel the screen asks the shell to reselect its tree node.
        Assert.Equal({"nodeChangeFoodRule"}, _harness.Messages.SelectedNodes)

        ' No discards the changes, closes the screen and clears the shell's message list.
        Assert.True(Close("No").Data)
        Assert.Null(_harness.View)
        Assert.Empty(_harness.Messages.Texts)
    End Sub
End Class
