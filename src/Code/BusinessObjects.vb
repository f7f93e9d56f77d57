Namespace MinoLix.Web.BusinessObjects

    ''' <summary>
    ''' A customer's profile: mailing address and phone ("area-prefix-line").
    ''' </summary>
    <Serializable()> _
    Public Class UserInformation
        Public Property UserID As String
        Public Property Address As String
        Public Property ApartmentSuite As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property Phone As String
    End Class

    Public Class UserLogin
        Public Enum Status
            Success
        End Enum

        Public Property LoginName As String
        Public Property LoginStatus As Status
    End Class

    Public Class Step1ValidationItems
        Public Property Valid As Integer
    End Class

    ' Handed to the views by the other steps; this page reads none of their members.
    Public Class Promotion
    End Class

    Public Class Step1Values
    End Class

    Public Class SurveyQuestion
    End Class

    Public Class GenericListItem
    End Class

End Namespace
