Imports MinoLix.Web.BusinessObjects
Imports MinoLix.Web.Views

Namespace MinoLix.Web.Presenters

    ''' <summary>
    ''' The stored profiles: the XML file named by the ProfileDataFile setting, read and written
    ''' with a DataSet. Its columns are named as the UserInformation members, plus LoginName and
    ''' UniqueIdentifierID.
    ''' </summary>
    Friend Module ProfileStore

        Public ReadOnly Fields As String() = {"Address", "ApartmentSuite", "City", "State", "Zip", "Phone"}
        Public ReadOnly SyncRoot As New Object

        Public Function Path() As String
            Return Hosting.HostingEnvironment.MapPath(ConfigurationManager.AppSettings("ProfileDataFile"))
        End Function

        Public Function Load() As DataSet
            Dim data As New DataSet
            data.ReadXml(Path)
            Return data
        End Function

        ''' <summary>
        ''' The profile whose column holds the value, or Nothing.
        ''' </summary>
        Public Function Find(ByVal data As DataSet, ByVal column As String, ByVal value As String) As DataRow
            For Each row As DataRow In data.Tables(0).Rows
                If row(column).ToString = value Then Return row
            Next
            Return Nothing
        End Function

    End Module

    Public Class MembershipPresenter

        Private ReadOnly view As IMembershipView

        Public Sub New(ByVal view As IMembershipView)
            Me.view = view
        End Sub

        ''' <summary>
        ''' Hands the login's stored profile to the view, or a blank one when it has none.
        ''' </summary>
        Public Sub GetExistingUserInformation(ByVal login As UserLogin)
            Dim info As New UserInformation
            Dim row As DataRow = Find(Load(), "LoginName", login.LoginName)
            If Not row Is Nothing Then
                info.UserID = row("UserID").ToString
                For Each field As String In Fields
                    CallByName(info, field, CallType.Let, row(field).ToString)
                Next
            End If
            view.LoginUserInformation = info
        End Sub

        ''' <summary>
        ''' Writes the fields to the stored profile with the same user id; nothing when there is none.
        ''' </summary>
        Public Sub SaveUserInformation(ByVal info As UserInformation)
            SyncLock SyncRoot
                Dim data As DataSet = Load()
                Dim row As DataRow = Find(data, "UserID", info.UserID)
                If Not row Is Nothing Then
                    For Each field As String In Fields
                        row(field) = CallByName(info, field, CallType.Get)
                    Next
                    data.WriteXml(Path)
                End If
            End SyncLock
        End Sub

        Public Sub IsExistingUser(ByVal login As UserLogin)
            view.IsExistingUser = Not Find(Load(), "LoginName", login.LoginName) Is Nothing
        End Sub

    End Class

    Public Class Step1Presenter

        Private ReadOnly view As IStep1View

        Public Sub New(ByVal view As IStep1View)
            Me.view = view
        End Sub

        Public Sub GetUniqueIdentifierID(ByVal userID As String)
            Dim row As DataRow = Find(Load(), "UserID", userID)
            If Not row Is Nothing Then
                view.UniqueIdentifierID = row("UniqueIdentifierID")
            End If
        End Sub

    End Class

    Public Class AddressValidatePresenter

        Private ReadOnly view As IAddressValidateView

        Public Sub New(ByVal view As IAddressValidateView)
            Me.view = view
        End Sub

        ''' <summary>
        ''' Asks the postal service (USPS Web Tools, API=Verify, at the UspsUrl setting) to verify
        ''' each address, and hands the view the addresses it found, in its spelling.
        ''' </summary>
        Public Sub AddressValidate(ByVal addresses As List(Of UserInformation))
            Dim found As New List(Of UserInformation)
            For Each adr As UserInformation In addresses
                Dim request As XElement = _
                    <AddressValidateRequest USERID=<%= ConfigurationManager.AppSettings("UspsUserID") %>>
                        <Address ID="0">
                            <Address1><%= adr.ApartmentSuite %></Address1>
                            <Address2><%= adr.Address %></Address2>
                            <City><%= adr.City %></City>
                            <State><%= adr.State %></State>
                            <Zip5><%= Left(adr.Zip, 5) %></Zip5>
                            <Zip4><%= Mid(adr.Zip & "", 7) %></Zip4>
                        </Address>
                    </AddressValidateRequest>
                Dim response As XElement = XElement.Load(ConfigurationManager.AppSettings("UspsUrl") & "?API=Verify&XML=" & _
                    Uri.EscapeDataString(request.ToString(SaveOptions.DisableFormatting)))

                ' An address the service does not know comes back holding an Error.
                For Each answer As XElement In response.<Address>
                    If Not answer.<Error>.Any Then
                        found.Add(New UserInformation With { _
                            .Address = answer.<Address2>.Value & "", _
                            .ApartmentSuite = answer.<Address1>.Value & "", _
                            .City = answer.<City>.Value & "", _
                            .State = answer.<State>.Value & "", _
                            .Zip = answer.<Zip5>.Value & If(answer.<Zip4>.Value > "", "-" & answer.<Zip4>.Value, "")})
                    End If
                Next
            Next
            view.ValidateAddress = found
        End Sub

    End Class

End Namespace
