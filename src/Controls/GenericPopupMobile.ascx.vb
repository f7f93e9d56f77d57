''' <summary>
''' A popup with a title, a message, and OK or OK and Cancel. The click raises PopUpComplete.
''' </summary>
Public Class GenericPopupMobile
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' OkCancel shows the Cancel button; Ok hides it, leaving OK as the only choice.
    ''' </summary>
    Public Enum PopUpButton
        Ok
        OkCancel
    End Enum

    Public Enum PopUpIcon
        Warning
    End Enum

    Protected pnlPopup As Panel
    Protected litTitle As Literal
    Protected litMessage As Literal
    Protected WithEvents btnOk As Button
    Protected WithEvents btnCancel As Button

    Public Event PopUpComplete(ByVal sender As Object, ByVal e As PopUpCompleteEventArgs)

    Public Sub ShowPopup(ByVal buttons As PopUpButton, ByVal icon As PopUpIcon, ByVal title As String, ByVal message As String, _
                         ByVal extra1 As String, ByVal extra2 As String)
        pnlPopup.Visible = True
        ' The icon name, lower-cased, becomes a second CSS class; for example, Warning gives
        ' "popup warning".
        pnlPopup.CssClass = "popup " & icon.ToString.ToLower
        litTitle.Text = title
        litMessage.Text = message
        ' Cancel's visibility is reset on every call, so a popup shown earlier with OkCancel does
        ' not leave Cancel showing for an Ok popup.
        btnCancel.Visible = (buttons = PopUpButton.OkCancel)
    End Sub

    ''' <summary>
    ''' Both buttons share this handler. It hides the popup before raising the event, and reports Ok
    ''' only when the sender is btnOk; any other sender reports Cancel.
    ''' </summary>
    Protected Sub Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOk.Click, btnCancel.Click
        pnlPopup.Visible = False
        RaiseEvent PopUpComplete(Me, New PopUpCompleteEventArgs(If(sender Is btnOk, PopUpCompleteEventArgs.PopUpResult.Ok, PopUpCompleteEventArgs.PopUpResult.Cancel)))
    End Sub

End Class

Public Class PopUpCompleteEventArgs
    Inherits EventArgs

    Public Enum PopUpResult
        Ok
        Cancel
    End Enum

    ''' <summary>
    ''' Set only in the constructor.
    ''' </summary>
    Public ReadOnly Property Result As PopUpResult

    Public Sub New(ByVal result As PopUpResult)
        Me.Result = result
    End Sub

End Class
