Imports MinoLix.Web.BusinessObjects

''' <summary>
''' Shows the entered and the suggested address; the customer takes the suggestion, keeps the
''' entry, or cancels, and SelectionMade tells which.
''' </summary>
Public Class Controls_ValidateAddressPopupMobile
    Inherits System.Web.UI.UserControl

    Protected pnlPopup As Panel
    Protected litEntered As Literal
    Protected litSuggested As Literal
    Protected WithEvents btnSuggested As Button
    Protected WithEvents btnEntered As Button
    Protected WithEvents btnCancel As Button

    Public Event SelectionMade(ByVal sender As Object, ByVal e As AddressArgs)

    ''' <summary>
    ''' Without a suggestion the popup is hidden, and the addresses last shown are kept in
    ''' ViewState for the choice made on this postback.
    ''' </summary>
    Public Sub ShowPopup(ByVal entered As UserInformation, ByVal suggested As UserInformation)
        pnlPopup.Visible = Not suggested Is Nothing
        If suggested Is Nothing Then Return

        ViewState("entered") = entered
        ViewState("suggested") = suggested
        litEntered.Text = Describe(entered)
        litSuggested.Text = Describe(suggested)
    End Sub

    Private Shared Function Describe(ByVal adr As UserInformation) As String
        Return HttpUtility.HtmlEncode(adr.Address & " " & adr.ApartmentSuite) & "<br />" & _
               HttpUtility.HtmlEncode(adr.City & ", " & adr.State & " " & adr.Zip)
    End Function

    Protected Sub btnSuggested_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSuggested.Click
        Session("useroverridden") = False
        RaiseEvent SelectionMade(Me, New AddressArgs(ViewState("suggested")))
    End Sub

    Protected Sub btnEntered_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEntered.Click
        Session("useroverridden") = True
        RaiseEvent SelectionMade(Me, New AddressArgs(ViewState("entered")))
    End Sub

    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        RaiseEvent SelectionMade(Me, New AddressArgs(Nothing))
    End Sub

End Class

Public Class AddressArgs
    Inherits EventArgs

    Public ReadOnly Property ChosenAddress As UserInformation

    Public Sub New(ByVal chosenAddress As UserInformation)
        Me.ChosenAddress = chosenAddress
    End Sub

End Class
