Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.FoodManagement.ChangeFoodRule
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports TALMEBEX.Infrastructure.Layout
Imports TALMEBEX.Shell
Imports TALMEBEX.Stubs

<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Starts the shell on the sample data and drives the screen as a user does.</summary>
Public Class ShellHarness
    Public ReadOnly Shell As ShellForm
    Public ReadOnly Messages As MessageListener

    ''' <summary>The sample data, with the record that starts with find replaced.</summary>
    Public Shared Function Data(Optional ByVal find As String = Nothing, Optional ByVal replacement As String = Nothing) As SampleData
        ' Each call rereads the file into a new SampleData, not the cached Current. Every line
        ' starting with find becomes the replacement, and an empty replacement drops those
        ' records.
        Return New SampleData(From line In File.ReadAllLines(SampleData.FilePath)
                              Select If(find IsNot Nothing AndAlso line.StartsWith(find), replacement, line))
    End Function

    Public Sub New(Optional ByVal sampleData As SampleData = Nothing)
        ' With no data given, the sample file is used as it stands.
        Shell = ShellForm.Start(If(sampleData, Data()))
        ' The form is shown so its controls get handles and can take focus, which Click depends
        ' on.
        Shell.Show()
        ' The listener is added to the root WorkItem so its EventSubscriptions are wired up;
        ' because it is added after Start, it misses anything published while the module loaded.
        Messages = Shell.RootWorkItem.Items.AddNew(Of MessageListener)()
        Application.DoEvents()
    End Sub

    Public Sub Fire(ByVal topic As String, ByVal e As System.EventArgs)
        ' Topics are fired globally as the shell fires them, and DoEvents lets the resulting UI
        ' work run before the caller checks anything.
        Shell.RootWorkItem.EventTopics(topic).Fire(Me, e, Nothing, PublicationScope.Global)
        Application.DoEvents()
    End Sub

    ''' <summary>Raises the node's topic as the shell's tree does and returns the screen it opens.</summary>
    Public Function OpenScreen() As ChangeFoodRuleView
        ' Unlike a click on the shell's tree, this skips the CloseYourView request, so it does not
        ' ask an open screen to close first.
        Fire("nodeChangeFoodRule", System.EventArgs.Empty)
        Return View
    End Function

    Public ReadOnly Property View() As ChangeFoodRuleView
        Get
            ' Nothing is returned when no screen is shown in the shell.
            Return FindAll(Of ChangeFoodRuleView)(Shell).FirstOrDefault()
        End Get
    End Property

    Public Shared Function Presenter(ByVal view As ChangeFoodRuleView) As ChangeFoodRuleViewPresenter
        ' The presenter is read from the view's private field "_presenter" by name, so renaming
        ' that field breaks these tests.
        Return CType(GetType(ChangeFoodRuleView).GetField("_presenter", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(view), ChangeFoodRuleViewPresenter)
    End Function

    Public Shared Function Navigator(ByVal view As ChangeFoodRuleView) As NavigatorControl
        Return FindAll(Of NavigatorControl)(view).First()
    End Function

    ''' <summary>Clicks the shell's, the navigator's or the screen's button with that text.</summary>
    Public Sub Click(ByVal text As String)
        ' Buttons are matched with "&" removed, so a mnemonic in a button's text does not stop the
        ' match.
        Dim button As Button = FindAll(Of Button)(Shell).FirstOrDefault(Function(b) b.Text.Replace("&", "") = text)
        If button IsNot Nothing Then
            ' Focusing the button first makes the control that held focus raise its leave and
            ' validation events, as a mouse click would.
            button.Focus()
            Application.DoEvents()
            button.PerformClick()
        Else
            ' If no button matches, the text is looked up in the tool strips' items, such as the
            ' shell's task strip; First throws when nothing matches.
            FindAll(Of ToolStrip)(Shell).SelectMany(Function(s) s.Items.Cast(Of ToolStripItem)()).First(Function(i) i.Text.Replace("&", "") = text).PerformClick()
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>Runs the action, answers the message box it shows with the given button and returns its text.</summary>
    Public Shared Function Answering(ByVal answer As String, ByVal action As Action) As String
        Dim shown As String = Nothing
        ' The message box is modal, so action() does not return until the box closes; a Windows
        ' Forms timer ticks on the UI thread during the box's message loop and answers it from
        ' there.
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.GetType().Name.Contains("MessageBox")).ToList()
                                       ' The text is read from a private field by name, so this
                                       ' depends on the runtime's message box implementation.
                                       shown = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
                                       ' The timer stops at the first box it finds, so only one
                                       ' box is answered for each call.
                                       timer.Stop()
                                       FindAll(Of Button)(box).First(Function(b) b.Text.Replace("&", "") = answer).PerformClick()
                                   Next
                               End Sub
        timer.Start()
        action()
        timer.Stop()
        Application.DoEvents()
        ' The result is Nothing when the action showed no box.
        Return shown
    End Function

    Public Shared Function FindAll(Of T As Control)(ByVal parent As Control) As IEnumerable(Of T)
        ' The search is recursive and depth-first, yielding each matching control before those
        ' nested inside it, and the parent itself is never included.
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) If(TypeOf c Is T, {CType(c, T)}, {}).Concat(FindAll(Of T)(c)))
    End Function

    ''' <summary>Keeps the texts last published on ShowMessages, the status texts and the nodes selected.</summary>
    Public Class MessageListener
        ''' <summary>
        ''' Texts is replaced on every publish, so it holds only the latest list, while Statuses and
        ''' SelectedNodes keep everything in order.
        ''' </summary>
        Public Texts As New List(Of String)
        Public ReadOnly Statuses As New List(Of String)
        Public ReadOnly SelectedNodes As New List(Of String)

        <EventSubscription("ShowMessages")> _
        Public Sub OnShowMessages(ByVal sender As Object, ByVal e As EventArgs(Of ClientList(Of cErrorMessage)))
            Texts = e.Data.Select(Function(m) m.PublicErrorDc).ToList()
        End Sub

        <EventSubscription("StatusUpdate")> _
        Public Sub OnStatusUpdate(ByVal sender As Object, ByVal e As EventArgs(Of String))
            Statuses.Add(e.Data)
        End Sub

        <EventSubscription("Select Treenode By Name")> _
        Public Sub OnSelectTreeNodeByName(ByVal sender As Object, ByVal e As EventArgs(Of String))
            SelectedNodes.Add(e.Data)
        End Sub
    End Class
End Class
