#Region "Imports"
Imports Microsoft.Practices.EnterpriseLibrary.Validation
Imports Microsoft.Practices.EnterpriseLibrary.Validation.Validators
Imports TALMEBEX.Infrastructure.Interface
Imports TALMEBEX.Infrastructure.Interface.BusinessEntities
#End Region

Namespace [Interface].BusinessEntities

    ''' <summary>The change food rules being edited, and the saved rules queued for deletion.</summary>
    Public Class cChangeFoodRuleDatasetEntity
        ''' <summary>
        ''' The lists start empty and are never Nothing, which CheckIfSaveNeeded relies on.
        ''' </summary>
        Public Property cChangeFoodRuleList() As New ClientList(Of cChangeFoodRule)
        Public Property cChangeFoodRuleDeletedList() As New ClientList(Of cChangeFoodRule)

        ''' <summary>True when a rule or food row is new, changed or queued for deletion.</summary>
        Public Function CheckIfSaveNeeded() As Boolean
            ' A queued deletion alone is enough, even when every remaining rule is unchanged.
            If cChangeFoodRuleDeletedList.Count > 0 Then Return True
            For Each rule As cChangeFoodRule In cChangeFoodRuleList
                ' The food rows deleted from a rule are counted here, at the rule level. This
                ' means removing a row from an otherwise untouched rule still needs a save.
                If rule.isNew OrElse rule.isChanged OrElse rule.cChangeFoodRuleProdContainerDeletedList.Count > 0 Then Return True
                For Each food As cChangeFoodRuleProdContainer In rule.cChangeFoodRuleProdContainerList
                    If food.isNew OrElse food.isChanged Then Return True
                Next
            Next
            ' An empty dataset, or one where nothing has changed, gives False.
            Return False
        End Function
    End Class

    ''' <summary>
    ''' A change food rule: its name, the participant profile it arrives at and its food rows.
    ''' Valid when it has a name that no other rule of its dataset has, and a profile.
    ''' </summary>
    <HasSelfValidation()> _
    Public Class cChangeFoodRule
        Inherits ClientEntity
        Private _name As String
        Private _pproId As Guid

        ''' <summary>
        ''' Only a new rule gets a fresh Guid here. An existing rule keeps the ID that the loader
        ''' assigns after construction.
        ''' </summary>
        Public Sub New(ByVal isNew As Boolean)
            Me.isNew = isNew
            If isNew Then ID = Guid.NewGuid()
        End Sub

        Public Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal value As String)
                ' Name and PPro_ID are set through SetField, while the other properties below are
                ' plain auto-properties.
                SetField(_name, value)
            End Set
        End Property

        Public Property PPro_ID() As Guid
            Get
                Return _pproId
            End Get
            Set(ByVal value As Guid)
                SetField(_pproId, value)
            End Set
        End Property

        Public Property cChangeFoodRuleProdContainerList() As New ClientList(Of cChangeFoodRuleProdContainer)
        Public Property cChangeFoodRuleProdContainerDeletedList() As New ClientList(Of cChangeFoodRuleProdContainer)
        Public Property ProfileFoodPackageSwitchIn() As Boolean
        ''' <summary>
        ''' The rule's dataset is needed for the duplicate-name check in Validate. When it is
        ''' Nothing, that check is skipped.
        ''' </summary>
        Public Property ChangeFoodRuleDataset() As cChangeFoodRuleDatasetEntity
        Public Property LocalModifiedDate() As String
        Public Property AllModifiedDate() As String
        Public Property AllModifiedUser() As String

        <SelfValidation()> _
        Public Sub Validate(ByVal results As ValidationResults)
            ' A blank or whitespace name gives only 9101, and the duplicate check does not run.
            If String.IsNullOrWhiteSpace(Name) Then
                results.AddResult(New WICValidationResult(9101, Me, "Name"))
            ElseIf ChangeFoodRuleDataset IsNot Nothing AndAlso ChangeFoodRuleDataset.cChangeFoodRuleList.Any( _
                    Function(other) other IsNot Me AndAlso String.Equals(Trim(other.Name), Trim(Name), StringComparison.OrdinalIgnoreCase)) Then
                ' Names are compared trimmed and ignoring case, and the rule itself is left out by
                ' reference. For example, " Milk " and "milk" clash. Because each rule sees the
                ' other, both rules of a clashing pair report 9102.
                results.AddResult(New WICValidationResult(9102, Me, "Name", Trim(Name)))
            End If
            ' This check runs apart from the name checks, so a single rule can report both a name
            ' error and 9103.
            If PPro_ID = Guid.Empty Then
                results.AddResult(New WICValidationResult(9103, Me, "PPro_ID"))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A food row of a rule: the food item (container), the change type and the quantity. The
    ''' quantity is a whole number from 0 to 999; with EBT delivery, products issued in decimals
    ''' allow steps of 0.01 (HUND), 0.25 (QRTR), 0.1 (TENS) or 0.5 (HALF).
    ''' </summary>
    <HasSelfValidation()> _
    Public Class cChangeFoodRuleProdContainer
        Inherits ClientEntity
        Private _pconId As Guid
        Private _changeTypeCd As String
        Private _displayQuantity As Decimal

        Public Sub New(ByVal isNew As Boolean, ByVal ruleID As Guid)
            Me.isNew = isNew
            ' CFRu_ID is set for existing rows as well, so every row points at the rule it was
            ' built under.
            CFRu_ID = ruleID
            If isNew Then ID = Guid.NewGuid()
        End Sub

        Public Property CFRu_ID() As Guid

        Public Property PCon_ID() As Guid
            Get
                Return _pconId
            End Get
            Set(ByVal value As Guid)
                SetField(_pconId, value)
            End Set
        End Property

        Public Property ChangeTypeCd() As String
            Get
                Return _changeTypeCd
            End Get
            Set(ByVal value As String)
                SetField(_changeTypeCd, value)
            End Set
        End Property

        Public Property DisplayQuantity() As Decimal
            Get
                Return _displayQuantity
            End Get
            Set(ByVal value As Decimal)
                SetField(_displayQuantity, value)
            End Set
        End Property

        Public Property Name() As String
        Public Property DecimalBasedIssuanceCd() As String
        Public Property StateFoodDeliveryType() As String
        Public Property LocalModifiedDate() As String

        <SelfValidation()> _
        Public Sub Validate(ByVal results As ValidationResults)
            ' The food label changes with the delivery type and is passed as 9104's parameter for
            ' the message text.
            Dim foodText As String = If(StateFoodDeliveryType = "EBT", "Category / Subcategory", "Food Item")
            If PCon_ID = Guid.Empty Then
                results.AddResult(New WICValidationResult(9104, Me, "PCon_ID", foodText))
            End If
            If String.IsNullOrWhiteSpace(ChangeTypeCd) Then
                results.AddResult(New WICValidationResult(9105, Me, "ChangeTypeCd"))
            End If
            Dim quantityStep As Decimal = QuantityStepOf()
            ' The quantity must be at least 0, below 1000, and a multiple of the step. With QRTR,
            ' 2.5 Mod 0.25 is 0 and passes, while 2.3 Mod 0.25 is 0.05 and fails. With the default
            ' step of 1, 1.5 fails but 999 passes.
            If DisplayQuantity < 0 OrElse DisplayQuantity >= 1000 OrElse DisplayQuantity Mod quantityStep <> 0 Then
                ' The result carries both the rejected quantity and the step that applied, for the
                ' message text.
                results.AddResult(New WICValidationResult(9106, Me, "DisplayQuantity", DisplayQuantity, quantityStep))
            End If
        End Sub

        Private Function QuantityStepOf() As Decimal
            If StateFoodDeliveryType = "EBT" Then
                ' The code is trimmed before matching, so padded codes still match.
                Select Case Trim(DecimalBasedIssuanceCd)
                    Case "HUND"
                        Return 0.01D
                    Case "QRTR"
                        Return 0.25D
                    Case "TENS"
                        Return 0.1D
                    Case "HALF"
                        Return 0.5D
                End Select
            End If
            ' A delivery type that is not EBT, or a missing or unrecognized issuance code, falls
            ' back to whole units.
            Return 1D
        End Function
    End Class

End Namespace
