' Collects a signed-in user's mailing address and phone number for step 1 of a redemption flow,
' checks the address, saves the profile and redirects to step 2. The page acts as the view for
' three presenters created in Init. Their results arrive through the write-only interface
' properties, which fill private fields that the page reads right after each presenter call. State
' that must survive postbacks is kept in ViewState: the user, cart and identifier IDs, and the
' address-confirmation flags. The Next click runs page validation and then the address check,
' which may stop and show a popup; the popup events later call the Next handler again to finish
' the save.
Imports System.Configuration
Imports System.Web.UI
Imports MinoLix.Web
Imports MinoLix.Web.UI
Imports MinoLix.Web.BusinessObjects
Imports MinoLix.Web.Presenters
Imports MinoLix.Web.Views
Imports MinoLix.Web.ApplicationObjects

Partial Public Class mobile_CydeTec_step1cont
    Inherits BasePage
    Implements IMembershipView, IStep1View, IAddressValidateView

#Region "Controls"

    ''' <summary>
    ''' Each input is paired with watermark, required and pattern validators, and callout extenders,
    ''' so most field checks run in the browser before btnNext_Click sees the postback.
    ''' </summary>
    Protected WithEvents txtAddress As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tbwAddress As Global.AjaxControlToolkit.TextBoxWatermarkExtender
    Protected WithEvents rfvAddress As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceAddress As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents RegExpValAddress As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents ValidatorCalloutExtender25 As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents txtAptNumber As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tbwAptNumber As Global.AjaxControlToolkit.TextBoxWatermarkExtender
    Protected WithEvents txtCity As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tbwCity As Global.AjaxControlToolkit.TextBoxWatermarkExtender
    Protected WithEvents rfvCity As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceCity As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents RegExpValCity As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents ValidatorCalloutExtender12 As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents ddlState As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents rfvState As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceState As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents txtZipCode As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents tbwZipCode As Global.AjaxControlToolkit.TextBoxWatermarkExtender
    Protected WithEvents rfvZipCode As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceZipCode As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents rfvZipCodePart2 As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents ValidatorCalloutExtender18 As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents txtArea As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtPrefix As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtExtension As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents TextBoxWatermarkExtender7 As Global.AjaxControlToolkit.TextBoxWatermarkExtender
    Protected WithEvents TextBoxWatermarkExtender8 As Global.AjaxControlToolkit.TextBoxWatermarkExtender
    Protected WithEvents TextBoxWatermarkExtender9 As Global.AjaxControlToolkit.TextBoxWatermarkExtender
    Protected WithEvents rfvArea As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vceArea As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents rfvCheckArea As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents ValidatorCalloutExtender22 As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents rfvPrefix As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents vcePrefix As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents rfcCheckPrefix As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents ValidatorCalloutExtender23 As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents rfvExtension As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ValidatorCalloutExtender1 As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents rfcCheckExtension As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents ValidatorCalloutExtender24 As Global.AjaxControlToolkit.ValidatorCalloutExtender
    Protected WithEvents btnBack As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnNext As Global.System.Web.UI.WebControls.Button
    ''' <summary>
    ''' Shared OK/OK-Cancel message box; its PopUpComplete event resumes the Next flow only while
    ''' the "addressconfirm" flag is set.
    ''' </summary>
    Protected WithEvents ModalPopup As Global.GenericPopupMobile
    ''' <summary>
    ''' Shows the entered address beside a suggested one; the user's pick comes back through
    ''' SelectionMade.
    ''' </summary>
    Protected WithEvents mpeAddrValidate As Global.Controls_ValidateAddressPopupMobile

#End Region

#Region "Declarations"

    ' User profile page (contact information, mailing address)

    Private _userID As String
    ''' <summary>
    ''' CartID and UniqueIdentifierID cache their values here, backed by ViewState; a zero here is
    ''' treated as not yet loaded.
    ''' </summary>
    Private _cartID As Integer
    Private _uniqueIdentifierID As Integer
    Private _step1ValidationResult As Integer
    ''' <summary>
    ''' Starts at -1 and changes only when a value arrives through the SaveCartID setter.
    ''' </summary>
    Private _saveCartID As Integer = -1
    ''' <summary>
    ''' Set through the IsExistingUser view property; SaveUserProfile returns it as its success
    ''' result.
    ''' </summary>
    Private _isExistingUser As Boolean
    ''' <summary>
    ''' The profile last delivered through LoginUserInformation; SaveUserProfile overwrites its
    ''' address and phone and passes it to the save.
    ''' </summary>
    Private _userInformation As UserInformation
    ''' <summary>
    ''' Suggested addresses delivered through ValidateAddress; ValidateAddressDataEntry compares
    ''' only the first entry.
    ''' </summary>
    Private _userInformationList As List(Of UserInformation)

    'Presenters
    Private membershipPresenter As MembershipPresenter
    Private step1Presenter As Step1Presenter
    Private addressValidate As AddressValidatePresenter

#End Region

#Region "Navigational Events"
    Protected Sub Step1_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Error
    End Sub

    ''' <summary>
    ''' Init runs before Load and the click handlers, so the presenters exist before LoadUserData or
    ''' btnNext_Click use them; each presenter gets this page as its view.
    ''' </summary>
    Protected Sub Step1_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        'Instantiate new instances of the presenters
        membershipPresenter = New MembershipPresenter(Me)
        step1Presenter = New Step1Presenter(Me)
        addressValidate = New AddressValidatePresenter(Me)
    End Sub

    Protected Sub Step1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The literal is appended with no separator, so any space before it has to come from the
        ' decoded setting.
        Page.Title = Server.UrlDecode(ConfigurationManager.AppSettings("CydeTecWebSiteName")) & "Redemption Step 1"
        mpeAddrValidate.ShowPopup(Nothing, Nothing)

        ' Stored data loads only on the first request, so a postback keeps what the user typed. An
        ' anonymous visitor gets UniqueIdentifierID -1, written to ViewState so that later
        ' postbacks read -1 back.
        If Request.IsAuthenticated Then
            If Not Page.IsPostBack Then
                'only want to load the data from the first post on..

                LoadUserData()

            End If
        Else
            If Not Page.IsPostBack Then
                UniqueIdentifierID = -1
            End If

        End If
        ' TabNext, used in the key handlers below, comes from this script, so it must be
        ' registered on every request that renders the phone boxes.
        Page.ClientScript.RegisterClientScriptInclude(Page.GetType(), "Global", ResolveClientUrl("~/Controls/autotab.js"))

        txtArea.Attributes.Add("onKeyDown", "TabNext(this, 'down', 3)")
        ' Both key handlers pass a length of 3; the key-up call also passes the next box's form
        ' element by client ID, chaining area to prefix to line.
        txtArea.Attributes.Add("onKeyUp", "TabNext(this, 'up', 3, this.form." & txtPrefix.ClientID & ")")

        txtPrefix.Attributes.Add("onKeyDown", "TabNext(this, 'down', 3)")
        txtPrefix.Attributes.Add("onKeyUp", "TabNext(this, 'up', 3, this.form." & txtExtension.ClientID & ")")

        ' Index 0 counts as no choice. For example, SelectedIndex 0 gets "requiredCSS" and 4 gets
        ' "selectedCSS". This runs on every load, so the style follows the current selection after
        ' each postback.
        ddlState.CssClass = IIf(ddlState.SelectedIndex > 0, "baseControl selectedCSS", "baseControl requiredCSS")
    End Sub

#End Region

#Region "Page Events"

    ''' <summary>
    ''' Redirect with its default arguments ends the current response right away.
    ''' </summary>
    Protected Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Redirect to the previous step (1)
        Response.Redirect("step1.aspx")
    End Sub

    ''' <summary>
    ''' Also called directly by both popup handlers with a Nothing EventArgs; neither argument is
    ''' read.
    ''' </summary>
    Protected Sub btnNext_Click(ByVal sender As Object, ByVal e As EventArgs)

        ' Validation runs explicitly so that IsValid reflects the current fields even when this
        ' method is reached from a popup event rather than from the button's own postback.
        Page.Validate()

        If Page.IsValid Then
            ' A False result means a popup is now showing; the flow resumes when that popup's
            ' event calls this method again.
            If ValidateAddressDataEntry() Then

                ' The session value is copied into ViewState and then parsed; a missing or
                ' non-boolean value leaves bolAdr False.
                Me.ViewState("useroverridden") = Session("useroverridden")

                ' Save the User Profile
                If SaveUserProfile() Then
                    ' Redirect to the next step (2)
                    Dim bolAdr As Boolean = False
                    If Not Me.ViewState("useroverridden") Is Nothing Then
                        Boolean.TryParse(Me.ViewState("useroverridden").ToString, bolAdr)
                    End If
                    ' Passing False avoids the thread abort that a plain Redirect raises;
                    ' CompleteRequest then skips the rest of the pipeline. For example, a stored
                    ' "True" gives "?adr=1", and anything else gives "?adr=0".
                    Response.Redirect("/mobile/cydetec/user/step2.aspx?adr=" & If(bolAdr, "1", "0"), False)
                    System.Web.HttpContext.Current.ApplicationInstance.CompleteRequest()
                Else
                    ' An error occured while attempting to save the user profile data
                    Dim ex As New Exception("An error occurred while attempting to save the user profile information. The user profile does not exist.")
                    ' The exception is built here only to carry the message into the error email;
                    ' it is never thrown.
                    Diagnostics.CurrentContext.SendErrorEmail(ex)

                    ' Warn the user before they clear the modal
                    ModalPopup.ShowPopup(GenericPopupMobile.PopUpButton.Ok, GenericPopupMobile.PopUpIcon.Warning, "Save User Profile", _
                        "An error occurred while attempting to save the user profile information.", String.Empty, String.Empty)
                End If
            End If
        Else
            'Get the Validation Errors into a single string
            Dim strErrs As String = String.Empty
            ' Each failed validator adds a line break and its message. For example, two failures
            ' give "<br />Msg A<br />Msg B", which is appended after the fixed heading.
            For Each validator As IValidator In Me.Validators
                If Not validator.IsValid Then
                    strErrs += "<br />" + validator.ErrorMessage
                End If
            Next

            ' Warn the user before they clear the modal            
            ModalPopup.ShowPopup(GenericPopupMobile.PopUpButton.Ok, GenericPopupMobile.PopUpIcon.Warning, "Save Error", _
                "There was an error saving your information. Please check the following and try again.<br />" + strErrs, String.Empty, String.Empty)
        End If
    End Sub

    ''' <summary>
    ''' When an address is chosen, it replaces the form fields and Next runs again.
    ''' "addressvalidated" is still set from the comparison step, so that second pass accepts
    ''' without comparing again. When nothing is chosen, both flags are cleared so the next click
    ''' starts the check over.
    ''' </summary>
    Protected Sub mpeAddrValidate_SelectionMade(ByVal sender As Object, ByVal e As AddressArgs) Handles mpeAddrValidate.SelectionMade
        If Not e.ChosenAddress Is Nothing Then
            txtAddress.Text = e.ChosenAddress.Address
            txtAptNumber.Text = e.ChosenAddress.ApartmentSuite
            txtCity.Text = e.ChosenAddress.City
            txtZipCode.Text = e.ChosenAddress.Zip
            ' The chosen state must match an item value in ddlState for the selection to be
            ' applied.
            ddlState.SelectedValue = e.ChosenAddress.State

            btnNext_Click(Page.FindControl("btnNext"), Nothing)

        Else
            Me.ViewState("addressconfirm") = Nothing
            Me.ViewState("addressvalidated") = Nothing
        End If
    End Sub
    ''' <summary>
    ''' This popup also shows save and validation errors. Only an OK on the "address not found"
    ''' question, while "addressconfirm" is set, resubmits; any other outcome clears the flag so the
    ''' question is asked again next time.
    ''' </summary>
    Protected Sub ModalPopup_PopUpComplete(ByVal sender As Object, ByVal e As PopUpCompleteEventArgs) Handles ModalPopup.PopUpComplete
        If Not Me.ViewState("addressconfirm") Is Nothing _
               AndAlso e.Result = PopUpCompleteEventArgs.PopUpResult.Ok Then
            btnNext_Click(Page.FindControl("btnNext"), Nothing)
        Else
            Me.ViewState("addressconfirm") = Nothing
        End If
    End Sub
#End Region

#Region "Interface Methods and Properties"

    ''' <summary>
    ''' ValidateAddressDataEntry reads this list right after calling AddressValidate, so it depends
    ''' on that call setting the property.
    ''' </summary>
    Public WriteOnly Property ValidateAddress() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.UserInformation) Implements Views.IAddressValidateView.ValidateAddress
        Set(ByVal value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.UserInformation))
            _userInformationList = value
        End Set
    End Property

    Public WriteOnly Property IsExistingUser() As Boolean Implements Views.IMembershipView.IsExistingUser
        Set(ByVal value As Boolean)
            _isExistingUser = value
        End Set
    End Property

    Public WriteOnly Property LoginResult() As MinoLix.Web.BusinessObjects.UserLogin Implements Views.IMembershipView.LoginResult
        Set(ByVal value As MinoLix.Web.BusinessObjects.UserLogin)
        End Set
    End Property

    ''' <summary>
    ''' A Nothing value is ignored, and any earlier profile is kept. Controls are filled only on the
    ''' first request; on postbacks only _userInformation is refreshed.
    ''' </summary>
    Public WriteOnly Property LoginUserInformation() As MinoLix.Web.BusinessObjects.UserInformation Implements Views.IMembershipView.LoginUserInformation
        Set(ByVal value As MinoLix.Web.BusinessObjects.UserInformation)
            If Not value Is Nothing Then
                _userInformation = value

                If Not Page.IsPostBack Then
                    txtAddress.Text = value.Address
                    txtAptNumber.Text = value.ApartmentSuite
                    txtCity.Text = value.City
                    ddlState.SelectedValue = value.State
                    txtZipCode.Text = value.Zip

                    ' SaveUserProfile writes two dashes; with fewer the line box stays empty.
                    If Not value.Phone Is Nothing _
                    AndAlso value.Phone.Contains("-") Then
                        Dim arr As String() = value.Phone.Split("-"c)
                        ' For example, "555-123-4567" fills the three boxes, and "1-555-123-4567"
                        ' gives area "1", prefix "555" and line "123".
                        txtArea.Text = arr(0)
                        txtPrefix.Text = arr(1)
                        txtExtension.Text = If(arr.Length > 2, arr(2), String.Empty)
                    End If

                    ' Setting UserID also writes it to ViewState, so LoadUserData's next call and
                    ' later postbacks can read it.
                    UserID = value.UserID

                End If

            End If
        End Set
    End Property

    Public WriteOnly Property LoginUserUID() As Integer Implements Views.IMembershipView.LoginUserUID
        Set(ByVal value As Integer)
            ' Routed through UniqueIdentifierID so the value is also written to ViewState.
            UniqueIdentifierID = value
        End Set
    End Property

    ''' <summary>
    ''' This setter and the SavedData, SurveyConfigurables and vehicle list setters below discard
    ''' their values.
    ''' </summary>
    Public WriteOnly Property Promotions() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.Promotion) Implements Views.IMembershipView.Promotions
        Set(ByVal value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.Promotion))

        End Set
    End Property

    ''' <summary>
    ''' Also updates CartID, and with it the ViewState copy.
    ''' </summary>
    Public WriteOnly Property SaveCartID() As Integer Implements IStep1View.SaveCartID
        Set(ByVal value As Integer)
            _saveCartID = value
            CartID = value
        End Set
    End Property

    Public WriteOnly Property SavedData() As MinoLix.Web.BusinessObjects.Step1Values Implements IStep1View.SavedData
        Set(ByVal value As MinoLix.Web.BusinessObjects.Step1Values)

        End Set
    End Property

    Public WriteOnly Property SurveyConfigurables() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.SurveyQuestion) Implements IStep1View.SurveyConfigurables
        Set(ByVal value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.SurveyQuestion))

        End Set
    End Property

    ''' <summary>
    ''' Passes the validation items to LoadValidatedData, which keeps only their Valid value.
    ''' </summary>
    Public WriteOnly Property ValidateData() As MinoLix.Web.BusinessObjects.Step1ValidationItems Implements IStep1View.ValidateData
        Set(ByVal value As MinoLix.Web.BusinessObjects.Step1ValidationItems)
            LoadValidatedData(value)
        End Set
    End Property

    Public WriteOnly Property VehicleMakes() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements IStep1View.VehicleMakes
        Set(ByVal value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))

        End Set
    End Property
    Public WriteOnly Property VehicleModels() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements IStep1View.VehicleModels
        Set(ByVal value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))

        End Set
    End Property
    Public WriteOnly Property VehicleYears() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem) Implements IStep1View.VehicleYears
        Set(ByVal value As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.GenericListItem))

        End Set
    End Property

    ''' <summary>
    ''' In Visual Basic a Nothing string equals "", so both an empty and an unset cache are refilled
    ''' from ViewState before returning.
    ''' </summary>
    Public Property UserID() As String Implements Views.IMembershipView.UserID, Views.IStep1View.UserID
        Get
            If _userID = "" Then
                _userID = ViewState("UserID")
            End If

            Return _userID
        End Get
        Set(ByVal value As String)
            _userID = value
            ViewState("UserID") = value
        End Set
    End Property

    ''' <summary>
    ''' Comparing an Integer with Nothing tests for 0, so a cart ID of 0 is re-read from ViewState
    ''' on every get. A missing ViewState entry converts to 0.
    ''' </summary>
    Public Property CartID() As Integer Implements Views.IMembershipView.CartID, Views.IStep1View.CartID
        Get
            'Return the latest values...
            If _cartID = Nothing Then
                _cartID = ViewState("CartID")
            End If

            Return _cartID
        End Get
        Set(ByVal value As Integer)
            _cartID = value
            ViewState("CartID") = value
        End Set
    End Property

    ''' <summary>
    ''' Same caching as CartID; a stored -1 is non-zero, so it stays cached after the first read.
    ''' </summary>
    Public Property UniqueIdentifierID() As Integer Implements Views.IMembershipView.UniqueIdentifierID, Views.IStep1View.UniqueIdentifierID
        Get
            'Return the latest values...
            If _uniqueIdentifierID = Nothing Then
                _uniqueIdentifierID = ViewState("UniqueIdentifierID")
            End If

            Return _uniqueIdentifierID
        End Get
        Set(ByVal value As Integer)
            _uniqueIdentifierID = value
            ViewState("UniqueIdentifierID") = value
        End Set
    End Property

    ''' <summary>
    ''' The getter always reads ViewState and ignores the cached field.
    ''' </summary>
    Public Property Step1ValidationResult() As Integer Implements Views.IStep1View.Step1ValidationResult
        Get
            'Return the latest values...
            _step1ValidationResult = ViewState("Step1ValidationResult")

            Return _step1ValidationResult
        End Get
        Set(ByVal value As Integer)
            _step1ValidationResult = value
            ViewState("Step1ValidationResult") = value
        End Set
    End Property


    ''' <summary>
    ''' Returns True when the save may go ahead. It builds one address from the form, sends it to
    ''' the address presenter and uses "addressconfirm" and "addressvalidated" in ViewState to
    ''' remember which popup has already been shown across postbacks.
    ''' </summary>
    Protected Function ValidateAddressDataEntry() As Boolean

        Dim isRet As Boolean = True

        Dim usrInfoList As New List(Of UserInformation)
        Dim usrInfo As UserInformation = New UserInformation()

        usrInfo.Address = txtAddress.Text.Trim
        usrInfo.ApartmentSuite = txtAptNumber.Text.Trim
        usrInfo.City = txtCity.Text.Trim
        ' Same value that SaveUserProfile later reads through SelectedValue.
        usrInfo.State = ddlState.SelectedItem.Value
        usrInfo.Zip = txtZipCode.Text.Trim
        usrInfoList.Add(usrInfo)

        addressValidate.AddressValidate(usrInfoList)

        ' With no suggestions, the first pass asks the user to confirm and returns False. After
        ' OK, the flag is non-Nothing and the address is accepted; only its presence is tested,
        ' not the stored 0.
        If _userInformationList.Count = 0 Then
            If Me.ViewState("addressconfirm") Is Nothing Then
                ModalPopup.ShowPopup(GenericPopupMobile.PopUpButton.OkCancel, GenericPopupMobile.PopUpIcon.Warning, "Address Validation", _
                     "The Address below was not found by the United States Postal Service. Are you sure you want to save this address?", String.Empty, String.Empty)
                Me.ViewState("addressconfirm") = 0
                isRet = False
            Else
                isRet = True
            End If
        Else
            ' The flag set when the suggestion popup opened lets the next pass accept once and
            ' then clears itself.
            If Not Me.ViewState("addressvalidated") Is Nothing Then
                Me.ViewState("addressvalidated") = Nothing
                isRet = True
            Else
                'compare the entered address with the validated one
                If Not _userInformationList(0).Address.ToLower = usrInfo.Address.ToLower Then
                    isRet = False
                ElseIf Not _userInformationList(0).ApartmentSuite.ToLower = usrInfo.ApartmentSuite.ToLower Then
                    isRet = False
                ElseIf Not _userInformationList(0).City.ToLower = usrInfo.City.ToLower Then
                    isRet = False
                ElseIf Not _userInformationList(0).Zip = usrInfo.Zip Then
                    isRet = False
                ElseIf Not _userInformationList(0).State = usrInfo.State Then
                    isRet = False
                End If

                ' On a mismatch, the user picks between the entered and suggested addresses; the
                ' flag makes the resubmission from SelectionMade skip this comparison.
                If Not isRet Then
                    mpeAddrValidate.ShowPopup(usrInfo, _userInformationList(0))
                    Me.ViewState("addressvalidated") = 1
                End If
            End If
        End If

        Return isRet

    End Function

    ''' <summary>
    ''' Load the user's profile, either from the database for existing users or from session state for new users.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub LoadUserData()

        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType.Name, "LoadUserData", String.Empty)

        ' Retrieve user information
        Dim userLogin As New UserLogin

        ' Called only for authenticated requests, so the identity name is the signed-in login.
        userLogin.LoginName = Page.User.Identity.Name
        userLogin.LoginStatus = UserLogin.Status.Success

        ' This call fills the form and sets UserID through LoginUserInformation, so it must come
        ' before GetUniqueIdentifierID, which reads Me.UserID.
        membershipPresenter.GetExistingUserInformation(userLogin)

        'need to be able to tell if it's an existing user
        step1Presenter.GetUniqueIdentifierID(Me.UserID)

    End Sub

    ''' <summary>
    ''' Save the user's profile to the database
    ''' </summary>
    ''' <returns>True if the save was successful.</returns>
    ''' <remarks></remarks>
    Protected Function SaveUserProfile() As Boolean

        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType.Name, "SaveUserProfile", String.Empty)

        ' Retrieve user information
        Dim userLogin As New UserLogin

        userLogin.LoginName = Page.User.Identity.Name
        userLogin.LoginStatus = UserLogin.Status.Success

        ' This refreshes _userInformation through the LoginUserInformation setter. On a postback
        ' that setter leaves the text boxes alone, so the user's typed values survive. The setter
        ' ignores Nothing, so a Nothing result leaves _userInformation unassigned on this request
        ' and the save fails.
        membershipPresenter.GetExistingUserInformation(userLogin)

        Dim userInfo As UserInformation = _userInformation
        If userInfo Is Nothing Then Return False

        ' Form values replace the loaded address fields, so the save keeps every other field of
        ' the stored profile.
        userInfo.Address = txtAddress.Text.Trim
        userInfo.ApartmentSuite = txtAptNumber.Text.Trim
        userInfo.City = txtCity.Text.Trim
        userInfo.State = ddlState.SelectedValue
        userInfo.Zip = txtZipCode.Text.Trim
        ' Always joined with two dashes, even when boxes are empty, giving "--". For example, 555,
        ' 123 and 4567 become "555-123-4567", which LoginUserInformation splits back into the
        ' boxes.
        userInfo.Phone = txtArea.Text.Trim & "-" & txtPrefix.Text.Trim & "-" & txtExtension.Text.Trim

        membershipPresenter.SaveUserInformation(userInfo)

        ' Success is whatever this membership check reports through the IsExistingUser setter
        ' after the save, not a result from SaveUserInformation.
        membershipPresenter.IsExistingUser(userLogin)

        ' The field belongs to a fresh page instance on each request, so it stays False unless the
        ' check above sets it.
        Return _isExistingUser

    End Function

    Protected Sub LoadValidatedData(ByVal dataReturn As Step1ValidationItems)
        ' Stored through the property, so the value also lands in ViewState.
        Step1ValidationResult = dataReturn.Valid
    End Sub

#End Region

End Class
