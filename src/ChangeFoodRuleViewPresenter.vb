' Drives the change-food-rule editing view: it loads rules and participant profiles through the
' food management proxy, translates them to client entities, fills in display data, and binds the
' view. Lookup lists for containers, products, categories, codes and profiles are fetched lazily
' and cached in fields for the presenter's lifetime. ValidateRule and ValidateFoods each fill
' their own error list and text, publish the combined errors, and Save refuses to run while either
' text is non-empty. Every translate call is wrapped by RegisterTranslators and RemoveTranslators
' in a Try/Finally. Closing runs through CheckAndSave, which may prompt, save, or cancel before
' OnCloseView tears everything down.
#Region " Imports "

Imports System.ComponentModel
Imports TALMEBEX.FoodManagement.ChangeFoodRule.Interface.BusinessEntities
Imports TALMEBEX.FoodManagement.ChangeFoodRule.Interface
Imports TALMEBEX.FoodRuleController.Interface.BusinessEntities
Imports TALMEBEX.FoodRuleController.Interface
Imports TALMEBEX.ErrorMessageController.Interface.BusinessEntities
Imports TALMEBEX.ErrorMessageController.Interface
Imports TALMEBEX.CodeController.Interface.BusinessEntities
Imports TALMEBEX.CodeController.Interface
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.Services
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
Imports Microsoft.Practices.CompositeUI
Imports Microsoft.Practices.CompositeUI.EventBroker
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports TALMEBEX.SystemParameterController.Interface.BusinessEntities
Imports TALMEBEX.SecurityController.Interface.Services
Imports TALMEBEX.LoginController.Interface.Services


#End Region

#Region " Change Food Presenter "
Public Class ChangeFoodRuleViewPresenter
  Inherits Presenter(Of IChangeFoodRuleView)
  ''' <summary>
  ''' Proxy used for both loading and saving the rule and profile datasets; supplied through the
  ''' constructor.
  ''' </summary>
  Private _foodManagementService As FoodManagementProxyService.IFoodManagementProxyService
  Private _translator As IEntityTranslatorService
  Private _codeService As CodeController.Interface.Services.ICodeService
  Private _systemParmService As SystemParameterController.Interface.Services.ISystemParameterService
  Private _cacheConfigService As CacheConfigController.Interface.Services.ICacheConfigService
  Private _errorService As ErrorMessageController.Interface.Services.IErrorMessageService
  Private _foodRulesService As FoodRuleController.Interface.Services.IFoodRuleService
  ''' <summary>
  ''' Cached result of the delivery-method system parameter; an empty value is looked up again on
  ''' the next read.
  ''' </summary>
  Private _stateFoodDeliveryType As String
  ''' <summary>
  ''' Current rule dataset; it is replaced wholesale after each save by the translated service
  ''' response.
  ''' </summary>
  Private _changeFoodRuleDatasetEntity As cChangeFoodRuleDatasetEntity
  Private _participantProfileDatasetEntity As cParticipantProfilesDatasetEntity
  Private _partProfiles As ClientList(Of cParticipantProfile)
  Private _activePartProfiles As ClientList(Of cParticipantProfile)
  ''' <summary>
  ''' Container lookup keyed by container ID, filled once by LoadFoodItemList and read by
  ''' PopulateFoodItemNames to name rule containers.
  ''' </summary>
  Private _foodItemList As SortedList(Of Guid, cProdContainerReadOnly) = New SortedList(Of Guid, cProdContainerReadOnly)
  ''' <summary>
  ''' Product lookup keyed by product ID, used to copy DecimalBasedIssuanceCd onto rule containers.
  ''' </summary>
  Private _productSortedList As SortedList(Of Guid, cProductReadOnly) = New SortedList(Of Guid, cProductReadOnly)
  Private _allContainers As ClientList(Of cProdContainerReadOnly)
  Private _allActiveContainers As ClientList(Of cProdContainerReadOnly)
  Private _allProducts As ClientList(Of cProductReadOnly)
  Private _allCategories As ClientList(Of cFoodCategoryReadOnly)
  Private _changeTypeCodes As ClientList(Of cCode)
  Private _activeChangeTypeCodes As ClientList(Of cCode)
  ''' <summary>
  ''' Error text from the last ValidateRule; Save is blocked while this or _strErrorMsgFood has any
  ''' length.
  ''' </summary>
  Private _strErrorMsgRule As System.Text.StringBuilder = New System.Text.StringBuilder
  Private _strErrorMsgFood As System.Text.StringBuilder = New System.Text.StringBuilder
  ''' <summary>
  ''' Error lists kept per source so that validating one side re-publishes the other side's last
  ''' errors as well.
  ''' </summary>
  Private _errorsRule As ClientList(Of cErrorMessage) = New ClientList(Of cErrorMessage)
  Private _errorsFood As ClientList(Of cErrorMessage) = New ClientList(Of cErrorMessage)
  Private _recPosChangeFoodRule As Integer = 0

#Region " Properties and Indexers "

  ''' <summary>
  ''' Filled by setter injection from the WorkItem's services.
  ''' </summary>
  <ServiceDependency()> _
  Public WriteOnly Property CodeService() As CodeController.Interface.Services.ICodeService
    Set(ByVal value As CodeController.Interface.Services.ICodeService)
      _codeService = value
    End Set
  End Property

  <ServiceDependency()> _
  Public WriteOnly Property SystemParmService() As SystemParameterController.Interface.Services.ISystemParameterService
    Set(ByVal value As SystemParameterController.Interface.Services.ISystemParameterService)
      _systemParmService = value
    End Set
  End Property


  <ServiceDependency()> _
Public WriteOnly Property CacheConfigService() As CacheConfigController.Interface.Services.ICacheConfigService
    Set(ByVal value As CacheConfigController.Interface.Services.ICacheConfigService)
      _cacheConfigService = value
    End Set
  End Property

  <ServiceDependency()> _
Public WriteOnly Property FoodRuleService() As FoodRuleController.Interface.Services.IFoodRuleService
    Set(ByVal value As FoodRuleController.Interface.Services.IFoodRuleService)
      _foodRulesService = value
    End Set
  End Property

  Friend ReadOnly Property ChangeFoodRuleData() As cChangeFoodRuleDatasetEntity
    Get
      Return _changeFoodRuleDatasetEntity
    End Get
  End Property

  Friend ReadOnly Property ParticipantProfileData() As cParticipantProfilesDatasetEntity
    Get
      Return _participantProfileDatasetEntity
    End Get
  End Property

  ''' <summary>
  ''' Loaded once from the food rule service and then cached; the EBT branch rewrites container FIDc
  ''' values in place, so every later reader sees the prefixed names.
  ''' </summary>
  Friend ReadOnly Property AllContainers() As ClientList(Of cProdContainerReadOnly)
    Get
      Dim strCatCode As String
      Dim strSubCatCode As String
      Dim strPrefixID As String
      Dim bPrefixFound As Boolean = False
      If _allContainers Is Nothing Then
        _allContainers = _foodRulesService.GetContainers(False, True)
        ' Under EBT each container's FIDc gets a "category-subcategory " prefix. For example,
        ' CategoryNr 5 and SubCategoryNr 12 give "05-012 ", so "Milk" becomes "05-012 Milk".
        If StateFoodDeliveryType = "EBT" Then
          ' check whether the product has different producthierarchy then the productcontainer
          For Each lobjProdCon As cProdContainerReadOnly In _allContainers
            strCatCode = String.Empty
            strSubCatCode = String.Empty
            ' Scans every product and then every category for each container, so the cost grows
            ' with containers times products.
            For Each lobjProd As cProductReadOnly In AllProducts
              If lobjProd.ID = lobjProdCon.Prod_ID Then
                strSubCatCode = lobjProd.SubCategoryNr.ToString("000")
                For Each lobjCat As cFoodCategoryReadOnly In AllCategories
                  If lobjCat.ID = lobjProd.FC_ID Then
                    strCatCode = lobjCat.CategoryNr.ToString("00")
                    strPrefixID = strCatCode & "-" & strSubCatCode & " "
                    ' The prefix counts as already present only when FIDc is longer than the
                    ' prefix and starts with it.
                    If strPrefixID.Length < lobjProdCon.FIDc.Length AndAlso lobjProdCon.FIDc.Substring(0, strPrefixID.Length) = strPrefixID Then
                      ' Once one container is found already prefixed, the outer loop stops, and
                      ' the remaining containers are left as they are.
                      bPrefixFound = True
                    Else
                      lobjProdCon.FIDc = strPrefixID & lobjProdCon.FIDc
                    End If
                    Exit For
                  End If
                Next
                ' Stops at the first product with a matching ID, whether or not a category matched
                ' it.
                Exit For
              End If
            Next
            If bPrefixFound Then
              Exit For
            End If
          Next
        End If

        ' Sorting after the prefixing means that, under EBT, containers are ordered by category
        ' and subcategory numbers first.
        _allContainers.SortList("FIDc", ComponentModel.ListSortDirection.Ascending)

      End If
      Return _allContainers
    End Get
  End Property

  Friend ReadOnly Property AllActiveContainers() As ClientList(Of cProdContainerReadOnly)
    Get
      If _allActiveContainers Is Nothing Then
        ' Built from AllContainers, so it carries the same EBT prefixes and sort order, filtered
        ' to Status "A".
        Dim lobjActiveContainers As IEnumerable(Of cProdContainerReadOnly) = (From Item As cProdContainerReadOnly In AllContainers
                                                                          Where Item.Status = "A")
        _allActiveContainers = New ClientList(Of cProdContainerReadOnly)
        ' Count enumerates the query. An empty result still leaves a non-Nothing empty list, so
        ' the query is not run again.
        If lobjActiveContainers IsNot Nothing AndAlso lobjActiveContainers.Count > 0 Then
          _allActiveContainers.AddRange(lobjActiveContainers)
        End If
      End If
      Return _allActiveContainers
    End Get
  End Property

  ''' <summary>
  ''' Empty until LoadFoodItemList runs.
  ''' </summary>
  Friend ReadOnly Property FoodItemList() As SortedList(Of Guid, cProdContainerReadOnly)
    Get
      Return _foodItemList
    End Get
  End Property

  Friend ReadOnly Property ProductSortedList() As SortedList(Of Guid, cProductReadOnly)
    Get
      Return _productSortedList
    End Get
  End Property

  Friend ReadOnly Property AllProducts() As ClientList(Of cProductReadOnly)
    Get
      If _allProducts Is Nothing Then
        ' Fetched once. AllContainers also reads this under EBT, so the first container load may
        ' trigger this call.
        _allProducts = _foodRulesService.GetProducts(False, False)
      End If
      Return _allProducts
    End Get
  End Property

  Friend ReadOnly Property AllCategories() As ClientList(Of cFoodCategoryReadOnly)
    Get
      If _allCategories Is Nothing Then
        _allCategories = _foodRulesService.GetFoodCategories(False, False)
      End If
      Return _allCategories

    End Get
  End Property

  ''' <summary>
  ''' Reads the "System.FoodBenefitDeliveryMethod" system parameter on first use. The value "EBT"
  ''' switches container prefixing and the wording of the duplicate-item error.
  ''' </summary>
  Friend ReadOnly Property StateFoodDeliveryType() As String
    Get

      If String.IsNullOrEmpty(_stateFoodDeliveryType) Then
        Dim lobjSystemParm As cSystemParameter = _
            _systemParmService.GetSystemParameter("System.FoodBenefitDeliveryMethod")
        _stateFoodDeliveryType = lobjSystemParm.CharacterValue
      End If

      Return _stateFoodDeliveryType

    End Get
  End Property

  ''' <summary>
  ''' ParticipantProfileData must already be loaded by OnViewReady; otherwise this getter fails when
  ''' it reads the profile list.
  ''' </summary>
  Friend ReadOnly Property ParticipantProfiles() As ClientList(Of cParticipantProfile)
    Get
      If _partProfiles Is Nothing Then
        Dim lcolParticipantProfiles As ClientList(Of cParticipantProfile) = ParticipantProfileData.cParticipantProfileList
        Dim lobjParticipantProfile As cParticipantProfile
        Dim strDisplayName As String

        _partProfiles = lcolParticipantProfiles
        'Set Display names
        For Each lobjPartProf As cParticipantProfile In _partProfiles
          ' The display name starts with the participant type description and may be extended with
          ' a breastfeeding level. If the type description is "X" and the level description is
          ' "Y", type "I" or "B" yields "X - BF Y".
          strDisplayName = Trim(Me.PartTypeDesc(Trim(lobjPartProf.ParticipantTypeCd)))
          If Trim(lobjPartProf.ParticipantTypeCd) = "I" Then
            ' Infant profiles use the infant code table, while "B" and "P" use the mother code
            ' table.
            strDisplayName = strDisplayName & " - BF " & Trim(InfantBFLevelDesc(Trim(lobjPartProf.BFLevelCd)))
          ElseIf Trim(lobjPartProf.ParticipantTypeCd) = "B" Then
            strDisplayName = strDisplayName & " - BF " & Trim(MotherBFLevelDesc(Trim(lobjPartProf.BFLevelCd)))
          ElseIf Trim(lobjPartProf.ParticipantTypeCd) = "P" Then
            If Not String.IsNullOrWhiteSpace(lobjPartProf.BFLevelCd) Then
              strDisplayName = strDisplayName & " - BF " & Trim(MotherBFLevelDesc(Trim(lobjPartProf.BFLevelCd)))
            End If
          End If
          lobjPartProf.DisplayName = strDisplayName
        Next

        'add a blank row to the sorted list
        lobjParticipantProfile = New cParticipantProfile
        With lobjParticipantProfile
          .ID = Guid.Empty
          .BFLevelCd = String.Empty
          .MaxAgeMoNr = Nothing
          .MinAgeMoNr = Nothing
          .MultiplesIn = False
          .SpecialDietIn = False
          .ParticipantTypeCd = String.Empty
        End With
        _partProfiles.Insert(0, lobjParticipantProfile)
        ' Sorting happens after the blank row is inserted, so its final position depends on how
        ' the sort places its unset DisplayName.
        _partProfiles.SortList("DisplayName", ComponentModel.ListSortDirection.Ascending)
      End If

      Return _partProfiles
    End Get
  End Property


  Public ReadOnly Property ChangeTypeCodes() As ClientList(Of CodeController.Interface.BusinessEntities.cCode)
    Get
      If _changeTypeCodes Is Nothing Then
        ' Loads the ChangeTypeCd code list once and caches it.
        Dim lobjCodeType As cCodeType = _codeService.GetCodeList(cCodeType.CodeTypeEnum.ChangeTypeCd, True)
        _changeTypeCodes = lobjCodeType.cCodeList
      End If
      Return _changeTypeCodes
    End Get
  End Property

  Friend ReadOnly Property ActiveChangeTypeCodes() As ClientList(Of cCode)
    Get
      If _activeChangeTypeCodes Is Nothing Then
        ' Builds from the full cached list, so ChangeTypeCodes is loaded first if needed.
        Dim lobjChangeTypeCodes As ClientList(Of cCode) = ChangeTypeCodes
        Dim lobjHash As Hashtable
        _activeChangeTypeCodes = New ClientList(Of cCode)
        lobjHash = New Hashtable
        lobjHash.Add("Status", "A")
        ' FindIntheList is given a one-entry criteria table (Status = "A") and the empty target
        ' list to fill.
        lobjChangeTypeCodes.FindIntheList(lobjHash, _activeChangeTypeCodes)
      End If
      Return _activeChangeTypeCodes
    End Get
  End Property

  Friend ReadOnly Property ActiveParticipantProfiles() As ClientList(Of cParticipantProfile)
    Get
      If _activePartProfiles Is Nothing Then
        ' Filters the dataset's profile list directly rather than ParticipantProfiles, so the
        ' blank row added there is not part of this filter.
        Dim lobjAllParticipantProfiles As ClientList(Of cParticipantProfile) = ParticipantProfileData.cParticipantProfileList
        Dim lobjHash As Hashtable
        _activePartProfiles = New ClientList(Of cParticipantProfile)
        lobjHash = New Hashtable
        lobjHash.Add("Status", "A")
        lobjAllParticipantProfiles.FindIntheList(lobjHash, _activePartProfiles)
      End If
      Return _activePartProfiles
    End Get
  End Property

  ''' <summary>
  ''' Declared Default, so the presenter can be indexed by a participant type code. The description
  ''' is not cached; each read calls the code service.
  ''' </summary>
  Default Public ReadOnly Property PartTypeDesc(ByVal sPartTypeCode As String) As String
    Get
      Dim strDesc As String
      strDesc = _codeService.GetCodeDescription(cCodeType.CodeTypeEnum.ParticipantTypeCd, sPartTypeCode)
      Return strDesc
    End Get
  End Property

  Public ReadOnly Property InfantBFLevelDesc(ByVal sBFLevelCode As String) As String
    Get
      Dim strDesc As String
      strDesc = _codeService.GetCodeDescription(cCodeType.CodeTypeEnum.InfantBFLevelCd, sBFLevelCode)
      Return strDesc
    End Get
  End Property

  Public ReadOnly Property MotherBFLevelDesc(ByVal sBFLevelCode As String) As String
    Get
      Dim strDesc As String
      strDesc = _codeService.GetCodeDescription(cCodeType.CodeTypeEnum.MotherBFLevelCd, sBFLevelCode)
      Return strDesc
    End Get
  End Property

#End Region

  ''' <summary>
  ''' Plain storage for a record position; nothing in this class reads it.
  ''' </summary>
  Friend Property RecPosChangeFoodRule() As Integer
    Get
      Return _recPosChangeFoodRule
    End Get
    Set(ByVal Value As Integer)
      _recPosChangeFoodRule = Value
    End Set
  End Property

#Region " Constructor and Reset "

  ''' <summary>
  ''' Both services come from the container; the translator service is the one that performs every
  ''' Translate call here.
  ''' </summary>
  Public Sub New(<ServiceDependency()> ByVal foodmanagementService As FoodManagementProxyService.IFoodManagementProxyService, _
                  <ServiceDependency()> ByVal translator As IEntityTranslatorService)
    MyBase.New()
    _translator = translator
    _foodManagementService = foodmanagementService
  End Sub


#End Region

#Region "Events"

  'ShowMessages is published when there are validation errors and you want to display them
  <EventPublication("ShowMessages", PublicationScope.[Global])> _
 Public Event SendMessages As EventHandler(Of EventArgs(Of ClientList(Of cErrorMessage)))

  <EventPublication("Select Treenode By Name", PublicationScope.[Global])> _
  Public Event SelectTreeNodeByName As EventHandler(Of EventArgs(Of String))
#End Region

#Region " Task-Related Methods "

#Region " OnViewReady "

  ''' <summary>
  ''' Loading order matters: rules are translated and food item names filled before profiles are
  ''' loaded, and mod dates are computed before the first BindData.
  ''' </summary>
  Public Overrides Sub OnViewReady()
    MyBase.OnViewReady()
    'Add Save button
    MyBase.AddSaveTask("Save", "&Save")
    ' The proxy call happens before translators are registered, so a failure here leaves no
    ' translators to remove.
    Dim objChangeFoodRuleDatasetEntity As TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRuleDatasetEntity = _foodManagementService.GetChangeFoodRules()
    Dim lobjTranslatorlist As List(Of IEntityTranslator) = Me.RegisterTranslators()
    Try
      _changeFoodRuleDatasetEntity = _translator.Translate(Of cChangeFoodRuleDatasetEntity)(objChangeFoodRuleDatasetEntity)
      ' Rules are sorted by Name before PopulateFoodItemNames, which then sorts each rule's
      ' containers.
      _changeFoodRuleDatasetEntity.cChangeFoodRuleList.SortList("Name", ComponentModel.ListSortDirection.Ascending)
      'set the Fooditemnames
      Me.PopulateFoodItemNames()

      'Load the Participant Profiles and translate it
      Dim participantProfiles As TALMEBEX.Services.FoodManagement.BusinessObjects.ParticipantProfilesDatasetEntity = _foodManagementService.GetParticipantProfiles()
      ' Profiles are translated while the same translators are still registered, which is why this
      ' call sits inside the Try.
      Me._participantProfileDatasetEntity = _translator.Translate(Of cParticipantProfilesDatasetEntity)(participantProfiles)
    Finally
      'Remove translators
      Me.RemoveTranslators(lobjTranslatorlist)
    End Try

    'Find the latest mod date and user  
    Me.FindModDateandUser()

    'Databind the first display (if nothing is passed in use the current row position bindData(0)
    View.BindData()
    'Show any system messages if necessary
    ShowSystemMessage()

  End Sub

#End Region

#Region " Save "

  ''' <summary>
  ''' Returns False without saving when the last validation left any error text. Otherwise it saves,
  ''' reloads display data, and rebinds to the item that was current.
  ''' </summary>
  Protected Overrides Function Save() As Boolean

    '' Make sure to get last control value before save.  
    View.SetFocus()
    ' Boolean to hold the return value from the Save call.
    Dim returnVal As Boolean = True
    ' We want to refocus on the same item if possible after the save.
    Dim lobjChangeFoodRule As cChangeFoodRule


    ' Both error builders are checked, so a failed ValidateRule or ValidateFoods from earlier
    ' editing blocks the save until the errors are cleared or revalidated.
    If _strErrorMsgRule.Length <= 0 AndAlso _strErrorMsgFood.Length <= 0 Then
      ' Set the focus back on the changefoodrule if possible.
      lobjChangeFoodRule = View.CurrentBoundItem()

      Me.DisplayStatus("Saving Change Food Rule Changes...")

      ' Shell will prepare all items in its scope to save. 
      View.PrepareToSave()

      ' Save the datasets that this view edited.

      Dim objChangeFoodRuleDatasetEntity As TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRuleDatasetEntity
      ' Registers the translators needed to translate data from/to the Service Gateway
      Dim lobjTranslatorlist As List(Of IEntityTranslator) = Me.RegisterTranslators
      Try
        ' Sends the translated dataset and receives the saved dataset back. If the response is
        ' Nothing, the rules are fetched again so the view still reflects the server.
        objChangeFoodRuleDatasetEntity = _foodManagementService.SaveChangeFoodRules(_translator.Translate(Of TALMEBEX.Services.FoodManagement.BusinessObjects.ChangeFoodRuleDatasetEntity)(_changeFoodRuleDatasetEntity))


        ' Set the _changeFoodRuleDatasetEntity equal to the response of the save.
        If objChangeFoodRuleDatasetEntity IsNot Nothing Then
          _changeFoodRuleDatasetEntity = _translator.Translate(Of cChangeFoodRuleDatasetEntity)(objChangeFoodRuleDatasetEntity)
        Else
          ' GetChangeFoodRules is called inside the Try here, so its result is translated while
          ' the translators are still registered.
          _changeFoodRuleDatasetEntity = _translator.Translate(Of cChangeFoodRuleDatasetEntity)(_foodManagementService.GetChangeFoodRules())
        End If
      Finally
        'Remove all translators
        Me.RemoveTranslators(lobjTranslatorlist)
      End Try

      'sort
      Me._changeFoodRuleDatasetEntity.cChangeFoodRuleList.SortList("Name", ComponentModel.ListSortDirection.Ascending)

      'set the Fooditemnames
      Me.PopulateFoodItemNames()
      'Update cache if button is clicked to edit a record
      _cacheConfigService.UpdateFoodRule()

      'Update the mod date and user
      Me.FindModDateandUser()
      ' Databind the curren row position.
      If lobjChangeFoodRule IsNot Nothing Then
        ' Rebinds by the ID captured before saving, because the dataset object has been replaced.
        View.BindData(lobjChangeFoodRule.ID)
      Else
        View.BindData()
      End If

      ' Set the view's common controls.
      Me.DisplayStatus("Ready")

      returnVal = True

    Else
      ' Shows rule errors followed by food errors in a single box.
      MessageBox.Show(_strErrorMsgRule.ToString() & _strErrorMsgFood.ToString(), "Information", _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Information)
      Return False
    End If

    Return returnVal

  End Function

#End Region

#Region " EndSave "
  ''' <summary>
  ''' After a completed save the view is put into read-only mode before the base class finishes.
  ''' </summary>
  Protected Overrides Sub EndSave(ByVal isdone As Boolean)

    If isdone Then
      View.MakeReadOnly(True)
    End If
    MyBase.EndSave(isdone)

  End Sub

#End Region

#Region " PrepareToClose "
  Protected Overrides Sub PrepareToClose()
    MyBase.PrepareToClose()
    View.PrepareToClose()
  End Sub
#End Region

#Region " BeginClose "
  ''' <summary>
  ''' Returns True when the view may close: either there is nothing to save, the user declines to
  ''' save, or the save succeeds.
  ''' </summary>
  Protected Function CheckAndSave() As Boolean
    ' checks for changes (IsDirty) and asks user if
    ' those changes need to be saved (CheckIfSaveNeeded)
    Dim returnVal As Boolean = True

    ' Check that all changes are committed before checking if save is needed.

    View.SetFocus()
    ' Check for Save Needed.
    Dim isSaveNeeded As Boolean
    ' Any pending edit is committed by SetFocus first, so CheckIfSaveNeeded sees it.
    isSaveNeeded = _changeFoodRuleDatasetEntity.CheckIfSaveNeeded()
    If isSaveNeeded Then

      ' Prompt user to save if needed    
      Dim lobjErrorService = WorkItem.Services.Get(Of ErrorMessageController.Interface.Services.IErrorMessageService)(True)
      ' Message 9041 supplies the prompt text.
      Dim errorMessage As cErrorMessage = lobjErrorService.GetErrorMessage(9041)
      Dim dlgResult As DialogResult = MessageBox.Show(errorMessage.PublicErrorDc, "Save Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

      ' Save the data.  If the save fails for any reason, the save
      ' method will let the user know.  Set returnval to the return 
      ' value of the save.
      Select Case dlgResult
        Case Windows.Forms.DialogResult.Cancel ' Do not close view since the user canceled.
          ' Keeps the view open and asks the shell to reselect this view's tree node by the name
          ' "nodeChangeFoodRule".
          returnVal = False
          Dim objEventArg As New EventArgs(Of String)
          objEventArg.Data = "nodeChangeFoodRule"
          RaiseEvent SelectTreeNodeByName(Me, objEventArg)
        Case Windows.Forms.DialogResult.No ' Just close since the user said do not save.
          Dim lobjErrors As ClientList(Of cErrorMessage) = New ClientList(Of cErrorMessage)
          ' Publishing an empty list clears any displayed validation messages before the unsaved
          ' view closes.
          RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(lobjErrors))
          returnVal = True
        Case Windows.Forms.DialogResult.Yes ' Save the data and close.
          ' Save returns False when validation errors remain, which keeps the view open.
          returnVal = Save()
      End Select
    Else
      returnVal = True
    End If

    Return returnVal
  End Function

#End Region

#Region " OnCloseView "
  ''' <summary>
  ''' Undoes what OnViewReady set up: the base close, the save task, and system messages, then
  ''' disposes the view and finally the presenter.
  ''' </summary>
  Public Sub OnCloseView()
    ' Fire the parent closeview event.
    MyBase.CloseView()


    ' Remove Save and close Task 
    RemoveSaveTask()

    ' Remove the SystemMessages
    RemoveSystemMessage()

    Dim tempView = TryCast(View, IDisposable)
    If tempView IsNot Nothing Then
      'ADO.Net Datasets and DataReaders will get closed/disposed when they arrive.
      'So Views shouldn't need to dispose of them differently
      tempView.Dispose()
    End If

    ' Dispose the presenter.  This will dispose the workitem and kill the view which calls this.
    Dispose()

    ' Closing will be handled by the shell or container.  That's 
    ' why it's not in this code.
  End Sub

  ''' <summary>
  ''' The result is written back into e.Data so the publisher of the close event can tell whether
  ''' the view actually closed.
  ''' </summary>
  Private Sub CloseMyView(ByVal e As EventArgs(Of Boolean))
    ' Check for any changes for saving.  If the data hasn't been saved yet
    ' our checksave and save code will kick in.
    ' If the save was successful then go ahead and run onclose-view

    e.Data = CheckAndSave()
    If e.Data Then
      OnCloseView()
    End If

  End Sub


  ''' <summary>
  ''' Both "CloseYourView" and "Close" topics route to the same check-and-close path on the UI
  ''' thread.
  ''' </summary>
  <EventSubscription("CloseYourView", ThreadOption.UserInterface)> _
  Public Sub OnCloseMyView(ByVal sender As Object, ByVal e As EventArgs(Of Boolean))
    ' Execute the CloseMyView method
    CloseMyView(e)
  End Sub

#End Region

  <EventSubscription("Close", ThreadOption.UserInterface)> _
  Public Sub OnClose(ByVal sender As Object, ByVal e As EventArgs(Of Boolean))
    CloseMyView(e)
  End Sub

#End Region

  ''' <summary>
  ''' Creates a new rule; it is not added to the dataset here.
  ''' </summary>
  Public Function CreateChangeFoodRule() As cChangeFoodRule
    Dim lobjChangeFoodRule As cChangeFoodRule = New cChangeFoodRule(True)
    Return lobjChangeFoodRule
  End Function

  ''' <summary>
  ''' Creates a container row tied to the given rule ID; the caller must add it to the rule's list.
  ''' </summary>
  Public Function CreateRuleProdContainer(ByVal ruleID As Guid) As cChangeFoodRuleProdContainer
    Return New cChangeFoodRuleProdContainer(True, ruleID)
  End Function

#Region "Validate"
  ''' <summary>
  ''' Validates one rule and its container rows, stores the resulting errors, and publishes them
  ''' together with the last food errors. Returns True only when both the rule and food error lists
  ''' are empty. A Nothing rule returns True and leaves earlier errors and the display untouched.
  ''' </summary>
  Public Function ValidateRule(ByRef rule As cChangeFoodRule, _
                                ByRef allrules As ClientList(Of cChangeFoodRule)) As Boolean

    If rule Is Nothing Then
      Return True
    End If
    _strErrorMsgRule.Length = 0
    Dim lobjErrorService = WorkItem.Services.Get(Of ErrorMessageController.Interface.Services.IErrorMessageService)(True)

    ' Clear the Errors List
    _errorsRule.Clear()

    ' Copies the chosen profile's FoodPackageSwitchIn onto the rule so rule-level validation can
    ' use it; if no profile matches, the rule keeps its previous value.
    If rule.PPro_ID <> Guid.Empty Then
      For Each lobjPartProf As cParticipantProfile In ParticipantProfiles
        If lobjPartProf.ID = rule.PPro_ID Then
          If lobjPartProf.FoodPackageSwitchIn Then
            rule.ProfileFoodPackageSwitchIn = True
          Else
            rule.ProfileFoodPackageSwitchIn = False
          End If
          Exit For
        End If
      Next
    End If

    ' Gives the rule access to the whole dataset, so validators can compare it against the other
    ' rules.
    rule.ChangeFoodRuleDataset = Me.ChangeFoodRuleData


    ' Each validation result's Message holds a numeric error-message ID. Convert.ToInt32 throws if
    ' it is not numeric. The stored text is formatted with the result's Parameters.
    Dim lobjResult As ValidationResults = Validation.Validate(rule)
    For Each lobjValidationResult As WICValidationResult In lobjResult
      'Pick up the appropriate error message from DB
      Dim lobjErrorMessage As cErrorMessage = lobjErrorService.GetErrorMessage(Convert.ToInt32(lobjValidationResult.Message))
      lobjErrorMessage.PublicErrorDc = String.Format(lobjErrorMessage.PublicErrorDc, lobjValidationResult.Parameters)
      _strErrorMsgRule.AppendLine(lobjErrorMessage.PublicErrorDc)
      _errorsRule.Add(lobjErrorMessage)
    Next

    'Check the products
    Dim strFoodVariable As String = String.Empty
    Dim lcolProducts As List(Of Guid) = New List(Of Guid)

    If StateFoodDeliveryType = "EBT" Then
      strFoodVariable = "Category / Subcategory"
    Else
      strFoodVariable = "Food Item"
    End If

    ' Reports one error 9006 per repeated container ID. For example, containers A, B, A produce
    ' one error, and A, A, A produce two.
    For Each lobjProduct As cChangeFoodRuleProdContainer In rule.cChangeFoodRuleProdContainerList
      If lcolProducts.Contains(lobjProduct.PCon_ID) Then
        Dim lobjError As cErrorMessage = lobjErrorService.GetErrorMessage(9006)
        lobjError.PublicErrorDc = String.Format(lobjError.PublicErrorDc, strFoodVariable)
        _errorsRule.Add(lobjError)
        _strErrorMsgRule.AppendLine(lobjError.PublicErrorDc)
      Else
        lcolProducts.Add(lobjProduct.PCon_ID)
      End If
    Next

    ' This branch covers food errors being empty, so it publishes only the rule errors; publishing
    ' an empty list clears the display.
    If _errorsFood.Count = 0 Then
      'Fire the error event
      RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(_errorsRule))
      ' With no food errors, the result is True only when there are no rule errors.
      Return (_errorsRule.Count = 0)
    ElseIf _errorsRule.Count = 0 Then
      'Fire the error event
      RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(_errorsFood))
      ' Reached only when food errors exist, so this always returns False.
      Return (_errorsFood.Count = 0)
    Else
      Dim lobjAllErrors As ClientList(Of cErrorMessage) = New ClientList(Of cErrorMessage)
      For Each lobjError1 As cErrorMessage In _errorsRule
        lobjAllErrors.Add(lobjError1)
      Next
      For Each lobjError1 As cErrorMessage In _errorsFood
        lobjAllErrors.Add(lobjError1)
      Next
      'Fire the error event
      RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(lobjAllErrors))
      Return False
    End If

  End Function

  ''' <summary>
  ''' Mirror of ValidateRule for a single container row. It keeps the last rule errors and publishes
  ''' them alongside the new food errors. Unlike ValidateRule there is no Nothing check, so food
  ''' must be set.
  ''' </summary>
  Public Function ValidateFoods(ByRef food As cChangeFoodRuleProdContainer) As Boolean
    _strErrorMsgFood.Length = 0
    Dim lobjErrorService = WorkItem.Services.Get(Of ErrorMessageController.Interface.Services.IErrorMessageService)(True)
    _errorsFood.Clear()

    'Run object level validation
    food.StateFoodDeliveryType = StateFoodDeliveryType
    Dim lobjResult As ValidationResults = Validation.Validate(food)
    For Each lobjValidationResult As WICValidationResult In lobjResult
      'Pick up the appropriate error message from DB
      Dim lobjErrorMessage As cErrorMessage = lobjErrorService.GetErrorMessage(Convert.ToInt32(lobjValidationResult.Message))
      lobjErrorMessage.PublicErrorDc = String.Format(lobjErrorMessage.PublicErrorDc, lobjValidationResult.Parameters)
      _errorsFood.Add(lobjErrorMessage)
      _strErrorMsgFood.AppendLine(lobjErrorMessage.PublicErrorDc)
    Next

    If _errorsRule.Count = 0 Then
      'Fire the error event
      RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(_errorsFood))
      Return (_errorsFood.Count = 0)
    ElseIf _errorsFood.Count = 0 Then
      'Fire the error event
      RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(_errorsRule))
      ' Reached only when rule errors exist, so this returns False.
      Return (_errorsRule.Count = 0)
    Else
      Dim lobjAllErrors As ClientList(Of cErrorMessage) = New ClientList(Of cErrorMessage)
      For Each lobjError1 As cErrorMessage In _errorsRule
        lobjAllErrors.Add(lobjError1)
      Next
      For Each lobjError1 As cErrorMessage In _errorsFood
        lobjAllErrors.Add(lobjError1)
      Next
      'Fire the error event
      RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(lobjAllErrors))
      Return False
    End If

  End Function

  ''' <summary>
  ''' Clears food errors so Save is no longer blocked by them. No event is raised, so the displayed
  ''' messages stay as they were.
  ''' </summary>
  Friend Sub ClearFoodErrors()
    _strErrorMsgFood.Length = 0
    ' Clear the Errors List
    _errorsFood.Clear()
  End Sub


  ''' <summary>
  ''' Resets both error sources and publishes an empty list, which clears the display and lets Save
  ''' proceed.
  ''' </summary>
  Friend Sub ClearAllErrors()
    _strErrorMsgRule.Length = 0
    _errorsRule.Clear()
    _strErrorMsgFood.Length = 0
    _errorsFood.Clear()
    Dim lobjAllErrors As ClientList(Of cErrorMessage) = New ClientList(Of cErrorMessage)
    RaiseEvent SendMessages(Me, New EventArgs(Of ClientList(Of cErrorMessage))(lobjAllErrors))

    Return
  End Sub

#End Region

#Region "Delete "
  ''' <summary>
  ''' Asks for a Yes/No confirmation using message 9040 with displayValue filled into its
  ''' placeholder; only Yes returns True.
  ''' </summary>
  Public Function ConfirmDeletion(ByVal displayValue As String) As Boolean

    Dim lobjErrorService = WorkItem.Services.Get(Of ErrorMessageController.Interface.Services.IErrorMessageService)()
    Dim lobjErrorMessage As cErrorMessage = lobjErrorService.GetErrorMessage(9040)
    lobjErrorMessage.PublicErrorDc = String.Format(lobjErrorMessage.PublicErrorDc, displayValue)

    Dim dlgResult As DialogResult = MessageBox.Show(lobjErrorMessage.PublicErrorDc, "Delete Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
    If dlgResult.Equals(DialogResult.Yes) Then
      Return True
    Else
      Return False
    End If

  End Function

#End Region

#Region "Lookup Lists "
  ''' <summary>
  ''' Keyed by container ID from AllContainers, including inactive ones; SortedList.Add throws if
  ''' the same ID appears twice.
  ''' </summary>
  Public Sub LoadFoodItemList()
    ' Clears the Existing List
    _foodItemList.Clear()
    For Each Item As cProdContainerReadOnly In AllContainers
      _foodItemList.Add(Item.ID, Item)
    Next
  End Sub

  ''' <summary>
  ''' Keyed by product ID; a duplicate ID throws, as in LoadFoodItemList.
  ''' </summary>
  Public Sub LoadProductList()
    ' Clears the Existing List
    _productSortedList.Clear()
    For Each Item As cProductReadOnly In AllProducts
      _productSortedList.Add(Item.ID, Item)
    Next
  End Sub

  ''' <summary>
  ''' Gives each rule container its display Name (the container's FIDc, prefixed under EBT) and the
  ''' product's DecimalBasedIssuanceCd. It then sorts each rule's containers by Name.
  ''' </summary>
  Private Sub PopulateFoodItemNames()
    ' Lookups load only while empty, so after the first call Save reuses the same container and
    ' product data.
    If _foodItemList.Count <= 0 Then
      Me.LoadFoodItemList()
    End If
    If _productSortedList.Count <= 0 Then
      Me.LoadProductList()
    End If
    Dim lguidProductID As Guid
    '' Set FoodItemNames
    For Each changeFoodRule As cChangeFoodRule In _changeFoodRuleDatasetEntity.cChangeFoodRuleList
      For Each changefoodrulePcont As cChangeFoodRuleProdContainer In changeFoodRule.cChangeFoodRuleProdContainerList
        ' Container IDs missing from the lookup keep their existing Name and issuance code.
        If _foodItemList.ContainsKey(changefoodrulePcont.PCon_ID) Then
          changefoodrulePcont.Name = _foodItemList.Item(changefoodrulePcont.PCon_ID).FIDc
          lguidProductID = _foodItemList.Item(changefoodrulePcont.PCon_ID).Prod_ID
          If _productSortedList.ContainsKey(lguidProductID) Then
            changefoodrulePcont.DecimalBasedIssuanceCd = Me._productSortedList.Item(lguidProductID).DecimalBasedIssuanceCd
          End If
        End If
      Next
      changeFoodRule.cChangeFoodRuleProdContainerList.SortList("Name", ComponentModel.ListSortDirection.Ascending)
    Next


  End Sub

  ''' <summary>
  ''' For each rule, picks the user and date of the most recent change across the rule and its
  ''' container rows. It stores them in AllModifiedDate and AllModifiedUser for display.
  ''' </summary>
  Private Sub FindModDateandUser()
    '' Find latest mod date
    For Each changeFoodRule As cChangeFoodRule In _changeFoodRuleDatasetEntity.cChangeFoodRuleList

      'Get the modified user and datetime from the root record
      'Find the max for children
      Dim modifiedUser As String = changeFoodRule.ModifiedUserName
      Dim modifiedDate As DateTime = changeFoodRule.LocalModifiedDt
      Dim modifiedDateString As String = changeFoodRule.LocalModifiedDate

      For Each changefoodrulePcont As cChangeFoodRuleProdContainer In changeFoodRule.cChangeFoodRuleProdContainerList
        ' A child replaces the running values only when its date is strictly later. For example,
        ' with a rule at 10:00 and children at 11:00 and 09:00, the 11:00 child's user and date
        ' are shown; on a tie the earlier-held values stay.
        If changefoodrulePcont.ModifyDt > modifiedDate Then
          modifiedDate = changefoodrulePcont.LocalModifiedDt
          modifiedUser = changefoodrulePcont.ModifiedUserName
          modifiedDateString = changefoodrulePcont.LocalModifiedDate
        End If
      Next
      changeFoodRule.AllModifiedDate = modifiedDateString
      changeFoodRule.AllModifiedUser = modifiedUser

    Next

  End Sub

#End Region

  ''' <summary>
  ''' Only looks up and returns the permissions for the given view name; the caller applies them.
  ''' </summary>
  Friend Function SetSecurity(ByVal viewName As String) As IUnitAccess
    Dim securityService As ISecurityService = WorkItem.Services.Get(Of ISecurityService)(True)
    Dim lobjSecurity As IUnitAccess = securityService.GetUnitPermission(viewName)
    Return lobjSecurity

  End Function


  ''' <summary>
  ''' The status text goes out on the root WorkItem's "StatusUpdate" topic.
  ''' </summary>
  Private Sub DisplayStatus(ByVal statusMessage As String)
    ' Sends the statusMessage back to the view via the EventTopic's event
    WorkItem.RootWorkItem.EventTopics("StatusUpdate").Fire(Me, New EventArgs(Of String)(statusMessage), Nothing, PublicationScope.[Global])
    ' DoEvents lets the status text paint before the blocking save call that follows.
    Application.DoEvents()
  End Sub

  ''' <summary>
  ''' Registers the six translators needed for rule and profile datasets, built with the current
  ''' session ID, staff ID and user-name map. It returns them so RemoveTranslators can unregister
  ''' exactly these instances.
  ''' </summary>
  Private Function RegisterTranslators() As List(Of IEntityTranslator)

    Dim lobjLoginService As LoginController.Interface.Services.ILoginService = WorkItem.Services.Get(Of LoginController.Interface.Services.ILoginService)(True)
    Dim lguidStfpID As Guid = lobjLoginService.GetStfpID
    Dim lguidSessionID As Guid = lobjLoginService.GetSessionID
    Dim lobjTranslators As List(Of IEntityTranslator) = New List(Of IEntityTranslator)
    Dim lstrDictionary As Dictionary(Of Guid, String) = lobjLoginService.GetUserNames
    Dim lobjTranslatorService As IEntityTranslatorService
    Dim lobjTranslator As IEntityTranslator
    ' Gets both services out of WorkItems
    lobjTranslatorService = WorkItem.Services.Get(Of IEntityTranslatorService)(True)

    'Register the translators

    lobjTranslator = New EntityTranslators.ChangeFoodRuleDatasetTranslator(lguidSessionID)
    lobjTranslators.Add(lobjTranslator)
    lobjTranslatorService.RegisterEntityTranslator(lobjTranslator)

    lobjTranslator = New EntityTranslators.ChangeFoodRuleProdContainerTranslator(lguidStfpID, lstrDictionary)
    lobjTranslators.Add(lobjTranslator)
    lobjTranslatorService.RegisterEntityTranslator(lobjTranslator)

    lobjTranslator = New EntityTranslators.ChangeFoodRuleTranslator(lguidStfpID, lstrDictionary)
    lobjTranslators.Add(lobjTranslator)
    lobjTranslatorService.RegisterEntityTranslator(lobjTranslator)

    lobjTranslator = New EntityTranslators.ParticipantProfilesDatasetTranslator(lguidSessionID)
    lobjTranslators.Add(lobjTranslator)
    lobjTranslatorService.RegisterEntityTranslator(lobjTranslator)
    lobjTranslator = New EntityTranslators.ParticipantProfileTranslator(lguidStfpID, lstrDictionary)
    lobjTranslators.Add(lobjTranslator)
    lobjTranslatorService.RegisterEntityTranslator(lobjTranslator)

    lobjTranslator = New EntityTranslators.ModRXPartProfileTranslator(lguidStfpID, lstrDictionary)
    lobjTranslators.Add(lobjTranslator)
    lobjTranslatorService.RegisterEntityTranslator(lobjTranslator)


    Return lobjTranslators
  End Function

  ''' <summary>
  ''' Must receive the list returned by RegisterTranslators; callers do this in a Finally so the
  ''' translators are removed even when translation fails.
  ''' </summary>
  Private Sub RemoveTranslators(ByVal translators As List(Of IEntityTranslator))

    Dim ltranslatorService As IEntityTranslatorService

    ltranslatorService = WorkItem.Services.Get(Of IEntityTranslatorService)(True)

    For Each translator As IEntityTranslator In translators
      ltranslatorService.RemoveEntityTranslator(translator)
    Next
  End Sub

End Class
#End Region
