Imports MinoLix.Web.BusinessObjects

Namespace MinoLix.Web.Views

    ''' <summary>
    ''' MembershipPresenter sets IsExistingUser from whether a stored profile has the login name,
    ''' and LoginUserInformation from that profile's fields.
    ''' </summary>
    Public Interface IMembershipView
        WriteOnly Property IsExistingUser() As Boolean
        WriteOnly Property LoginResult() As UserLogin
        ''' <summary>
        ''' Always receives a new object, never Nothing: when the login has no stored row, its
        ''' members are left unset.
        ''' </summary>
        WriteOnly Property LoginUserInformation() As UserInformation
        WriteOnly Property LoginUserUID() As Integer
        WriteOnly Property Promotions() As List(Of Promotion)
        Property UserID() As String
        Property CartID() As Integer
        Property UniqueIdentifierID() As Integer
    End Interface

    ''' <summary>
    ''' Step1Presenter sets UniqueIdentifierID only when a stored profile has the given UserID;
    ''' otherwise the property keeps its earlier value.
    ''' </summary>
    Public Interface IStep1View
        WriteOnly Property SaveCartID() As Integer
        WriteOnly Property SavedData() As Step1Values
        WriteOnly Property SurveyConfigurables() As List(Of SurveyQuestion)
        WriteOnly Property ValidateData() As Step1ValidationItems
        WriteOnly Property VehicleMakes() As List(Of GenericListItem)
        WriteOnly Property VehicleModels() As List(Of GenericListItem)
        WriteOnly Property VehicleYears() As List(Of GenericListItem)
        Property UserID() As String
        Property CartID() As Integer
        Property UniqueIdentifierID() As Integer
        Property Step1ValidationResult() As Integer
    End Interface

    Public Interface IAddressValidateView
        ''' <summary>
        ''' Set once per AddressValidatePresenter call with only the addresses the service
        ''' confirmed, spelled as the service returned them; when none is found, the list is empty,
        ''' not Nothing.
        ''' </summary>
        WriteOnly Property ValidateAddress() As List(Of UserInformation)
    End Interface

End Namespace
