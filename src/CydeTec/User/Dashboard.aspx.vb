Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports System.Configuration
Imports System.Data
Imports System.Web.Security

Imports MinoLix.Web
Imports MinoLix.Web.BusinessObjects
Imports MinoLix.Web.Views
Imports MinoLix.Web.Presenters
Imports System.Text

Partial Class CydeTec_User_Dashboard
    Inherits MinoLix.Web.UI.BasePage
    Implements IRequiresSessionState, IMembershipView, IDashboardView

    ''' <summary>
    ''' Shows a signed-in user's profile summary and a paged grid of their redemptions, and lets
    ''' them edit or delete items still in the cart or open the receipt for submitted ones. On the
    ''' first GET, Load calls LoadPageData, which asks the two presenters for the user, the unique
    ''' identifier and the redemption list. The results arrive through the view property setters,
    ''' which store UserID and UniqueIdentifierID in ViewState so that postbacks can rebind without
    ''' reloading the user. Deleting an item goes through a confirmation popup, and the popup's
    ''' callback sets a flag that LoadComplete reads to rebind the grid.
    ''' </summary>
    Private _cartItemDeleted As Boolean = False
    Private membershipPresenter As MembershipPresenter
    Private dashboardPresenter As DashboardPresenter
    Private _isExistingUser As Boolean
    Private _userID As String
    Private _cartID As Integer
    Private _uniqueIdentifierID As Integer


#Region " Event Handlers "

    Protected Sub CydeTec_User_Dashboard_Error(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Error
        ' Server.GetLastError returns the unhandled exception for this request. Nothing here
        ' clears it, so normal ASP.NET error handling still follows the email.
        Dim ex As Exception = Server.GetLastError()
        ' Add the page name to the Error Log 
        Diagnostics.CurrentContext.PageName = "CydeTec/User/Dashboard.aspx"
        ' The page name is set on the shared context first so that the email sent here carries it.
        Diagnostics.CurrentContext.SendErrorEmail(ex)

    End Sub

    Protected Sub CydeTec_User_Dashboard_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ' The presenters are built in Init, taking this page as their view, so they exist before
        ' Load and before any postback event handler uses them.
        Me.membershipPresenter = New MembershipPresenter(Me)
        Me.dashboardPresenter = New DashboardPresenter(Me)
    End Sub

    Protected Sub CydeTec_User_Dashboard_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If the setting is missing, the concatenation treats it as empty and the title is just
        ' "Dashboard". No separator is inserted.
        Page.Title = ConfigurationManager.AppSettings("CydeTecWebSiteName") & "Dashboard"

        If Request.IsAuthenticated = True Then
            If Page.IsPostBack = False Then
                ' This runs only on the first request, so postbacks rely on the UserID and
                ' UniqueIdentifierID values kept in ViewState.
                LoadPageData()
            End If
        Else
            'must have someone sitting on a webpage without logging in so redirect
            HttpContext.Current.Response.Redirect("~/CydeTec/Login.aspx", False)
            ' Redirect with False does not end the response with an exception. CompleteRequest
            ' makes the pipeline skip to EndRequest, but the rest of the page lifecycle for this
            ' request still runs.
            HttpContext.Current.ApplicationInstance.CompleteRequest()
        End If
    End Sub

    Protected Sub CydeTec_User_Dashboard_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        ' Postback events such as PopUpComplete are raised after Load and before LoadComplete, so
        ' a deletion made in this request is already in the data when the grid is rebound here.
        If Page.IsPostBack AndAlso _cartItemDeleted Then
            dashboardPresenter.GetRedemptionInformation(UserID, UniqueIdentifierID)
        End If
    End Sub

    Protected Sub btnSubmitNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmitNew.Click
        'Clear out the Profile
        If Request.IsAuthenticated Then
            ' The profile is cleared before leaving for Step1, so the new submission does not
            ' inherit a CartID or SubmissionID from an earlier one.
            AppGlobal.ClearWebsiteProfileProperties(Profile)
        End If

        HttpContext.Current.Response.Redirect("~/CydeTec/Step1.aspx", False)
        HttpContext.Current.ApplicationInstance.CompleteRequest()
    End Sub

    Protected Sub gvDashboard_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles gvDashboard.PageIndexChanging
        If Page.User.Identity.IsAuthenticated Then
            ' The grid is bound from a list rather than a data source control, so it must be given
            ' the new page index and rebound by hand, or the page would not change.
            gvDashboard.PageIndex = e.NewPageIndex
            dashboardPresenter.GetRedemptionInformation(UserID, UniqueIdentifierID)
        End If
    End Sub

    Protected Sub gvDashboard_RowCommand(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCommandEventArgs) Handles gvDashboard.RowCommand
        If e.CommandName = "EditRedemption" Then
            Dim btn As ImageButton = CType(e.CommandSource, ImageButton)

            ' Get the Data Row which contains this button
            Dim dRow As GridViewRow = CType(btn.NamingContainer, GridViewRow)

            ' Retrieve the CartID from the CommandArgument
            Dim cartID As Integer = CInt(e.CommandArgument)

            ' This reads ClientID from the row's DataKeys, so the grid must list ClientID among
            ' its key names. The value picks which client folder handles the item.
            Dim clientID As String = CType(gvDashboard.DataKeys(dRow.RowIndex)("ClientID"), String)

            Profile.CartID = cartID
            ' The profile is saved before redirecting so that the Step1 page reads this CartID.
            ' The argument is the row's ItemID, which RowDataBound set on btnEdit.
            Profile.Save()

            Select Case clientID
                Case "1"
                    HttpContext.Current.Response.Redirect("~/Obsalia/Step1.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case "2"
                    HttpContext.Current.Response.Redirect("~/CydeTec/Step1.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case "3"
                    HttpContext.Current.Response.Redirect("~/Dalvevio/Step1.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case Else
                    ' Any ClientID other than "1", "2" or "3", including an empty one, goes to the
                    ' same folder as "1".
                    HttpContext.Current.Response.Redirect("~/Obsalia/Step1.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
            End Select
        ElseIf e.CommandName = "DeleteRedemption" Then
            ' Nothing is deleted here. The item id travels as the popup's argument and comes back
            ' in myModalPopup_PopUpComplete only if the user confirms.
            myModalPopup.ShowPopup(GenericPopup.PopUpButton.YesNo, GenericPopup.PopUpIcon.Question, GenericPopup.PopUpWidth.Normal, _
                                                                "Are you sure?", _
                                                                "Are you sure you want to delete this redemption?<br /><br />", _
                                                                "DeleteRedemption", CStr(e.CommandArgument))
        ElseIf e.CommandName = "ViewReceipt" Then
            'User clicks to view Online Receipt
            Dim btn As LinkButton = CType(e.CommandSource, LinkButton)

            ' Get the Data Row which contains this button
            Dim dRow As GridViewRow = CType(btn.NamingContainer, GridViewRow)

            ' Retrieve the SubmissionID from the CommandArgument
            Dim submissionID As Integer = CInt(e.CommandArgument)

            Dim clientID As String = CType(gvDashboard.DataKeys(dRow.RowIndex)("ClientID"), String)

            ' Unlike the edit path, the profile is cleared first, so only SubmissionID is carried
            ' to the receipt page.
            AppGlobal.ClearWebsiteProfileProperties(Profile)

            Profile.SubmissionID = submissionID
            Profile.Save()

            Select Case clientID
                Case "1"
                    HttpContext.Current.Response.Redirect("~/Obsalia/User/OnlineReceipt.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case "2"
                    HttpContext.Current.Response.Redirect("~/CydeTec/User/OnlineReceipt.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case "3"
                    HttpContext.Current.Response.Redirect("~/Dalvevio/User/OnlineReceipt.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
                Case Else
                    HttpContext.Current.Response.Redirect("~/Obsalia/User/OnlineReceipt.aspx", False)
                    HttpContext.Current.ApplicationInstance.CompleteRequest()
            End Select

        End If
    End Sub

    ''' <summary>
    ''' RowCreated fires both when binding and when rows are rebuilt from ViewState, so the classes
    ''' are applied on postbacks that do not rebind. A row whose state combines flags, such as
    ''' Alternate with Edit, matches neither test and keeps its markup class.
    ''' </summary>
    Protected Sub gvDashboard_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvDashboard.RowCreated
        Select Case e.Row.RowType
            Case DataControlRowType.DataRow
                If e.Row.RowState = DataControlRowState.Normal Then
                    e.Row.CssClass = "row"
                ElseIf e.Row.RowState = DataControlRowState.Alternate Then
                    e.Row.CssClass = "alternateRow"
                End If
        End Select
    End Sub

    Protected Sub gvDashboard_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles gvDashboard.RowDataBound
        If e.Row.RowType = DataControlRowType.DataRow Then

            Dim status As String = String.Empty

            Dim btnEdit As ImageButton = CType(e.Row.FindControl("btnEdit"), ImageButton)
            Dim btnDelete As ImageButton = CType(e.Row.FindControl("btnDelete"), ImageButton)
            Dim btnView As LinkButton = CType(e.Row.FindControl("btnViewReceipt"), LinkButton)

            Dim lblPurchaseDate As Label = CType(e.Row.FindControl("lblPurchaseDate"), Label)
            Dim lblSubmissionDate As Label = CType(e.Row.FindControl("lblSubmissionDate"), Label)
            Dim lblSubmissionID As Label = CType(e.Row.FindControl("lblSubmissionID"), Label)

            ' The data item exists only during DataBind, which means when the
            ' RedemptionInformation setter runs.
            Dim item As RedemptionInformation = CType(e.Row.DataItem, RedemptionInformation)

            'For SubmissionID
            If item.SubmissionID > 0 Then
                ' The integer is converted to text implicitly. A SubmissionID of 0 or less shows
                ' as blank.
                lblSubmissionID.Text = item.SubmissionID
            Else
                lblSubmissionID.Text = String.Empty
            End If

            'For PurchaseDate
            If item.PurchaseDate = CDate("01/01/1900") Then
                lblPurchaseDate.Text = String.Empty
            Else
                lblPurchaseDate.Text = FormatDateTime(item.PurchaseDate, DateFormat.ShortDate)
            End If

            If item.SubmissionDate = CDate("01/01/1900") Then
                lblSubmissionDate.Text = String.Empty
            Else
                lblSubmissionDate.Text = FormatDateTime(item.SubmissionDate, DateFormat.ShortDate)
            End If

            ' Indicator 0 means the item is still in the cart. It gets Edit and Delete, both
            ' carrying ItemID, and no receipt link. Indicator 1 shows only the receipt link
            ' carrying SubmissionID, and 2 hides all three. Any other value leaves the visibility
            ' set in the markup.
            If item.Indicator = 0 Then
                '0 - Item is In Cart
                btnEdit.Visible = True
                btnEdit.CommandArgument = item.ItemID

                btnDelete.Visible = True
                btnDelete.CommandArgument = item.ItemID

                btnView.Visible = False

            ElseIf item.Indicator = 1 Then
                '1 - Item is Submitted
                btnEdit.Visible = False
                btnDelete.Visible = False

                btnView.Visible = True
                btnView.CommandArgument = item.SubmissionID

            ElseIf item.Indicator = 2 Then
                'Empty Gridview Row
                btnEdit.Visible = False
                btnDelete.Visible = False
                btnView.Visible = False
            End If
        End If
    End Sub

#End Region

    Protected Sub LoadPageData()

        ' Records entry to this method in the diagnostics trace under the page's type name.
        Diagnostics.CurrentContext.AddTraceInfo(Me.GetType.Name, "LoadPageData", String.Empty)

        Dim loginObject As New UserLogin

        loginObject.LoginName = Page.User.Identity.Name
        ' A successful login status is asserted here because the request was already checked as
        ' authenticated.
        loginObject.LoginStatus = UserLogin.Status.Success

        ' Get the user's information
        membershipPresenter.GetExistingUserInformation(loginObject)

        ' The ID passed here is the UserID that the membership call just stored through
        ' LoginUserInformation.
        dashboardPresenter.GetUniqueIdentifierID(UserID)

        dashboardPresenter.GetRedemptionInformation(UserID, UniqueIdentifierID)

        'Added to handle error 1/31/2014
        Select Case UniqueIdentifierID

            ' A result of -1 and any value above 0 rebind the list. A result of 0, or anything
            ' below -1, signs the user out and sends them to login with typ=001.
            Case -1
                dashboardPresenter.GetRedemptionInformation(UserID, UniqueIdentifierID)

            Case 0
                FormsAuthentication.SignOut()
                ' Unlike the other redirects, this overload ends the response at once, so no later
                ' page code runs for this request.
                HttpContext.Current.Response.Redirect("~/CydeTec/Login.aspx?typ=001")
            Case Is < -1
                FormsAuthentication.SignOut()
                HttpContext.Current.Response.Redirect("~/CydeTec/Login.aspx?typ=001")

            Case Else
                dashboardPresenter.GetRedemptionInformation(UserID, UniqueIdentifierID)

        End Select

    End Sub

    ''' <summary>
    ''' Every field is HTML-encoded because the label renders its Text as raw HTML, and only the
    ''' literal tags are meant as markup. The output is a bold name line, then the address and
    ''' suite, then "City, State Zip", then the phone number.
    ''' </summary>
    Protected Sub DisplayUserInfo(ByVal userInfo As UserInformation)
        ' Display the user information
        Dim userInfoText As New StringBuilder

        userInfoText.Append("<b>")
        userInfoText.Append(HttpUtility.HtmlEncode(userInfo.FirstName)).Append(" ").Append(HttpUtility.HtmlEncode(userInfo.LastName))
        userInfoText.Append("</b><br />")

        userInfoText.Append(HttpUtility.HtmlEncode(userInfo.Address)).Append(" ").Append(HttpUtility.HtmlEncode(userInfo.ApartmentSuite))
        userInfoText.Append("<br />")

        userInfoText.Append(HttpUtility.HtmlEncode(userInfo.City)).Append(", ").Append(HttpUtility.HtmlEncode(userInfo.State)).Append(" ")
        userInfoText.Append(HttpUtility.HtmlEncode(userInfo.Zip))
        userInfoText.Append("<br />")

        userInfoText.Append(HttpUtility.HtmlEncode(userInfo.Phone))

        lblUserInfo.Text = userInfoText.ToString

    End Sub

    'to handle call back from popup
    Protected Sub myModalPopup_PopUpComplete(ByVal sender As Object, ByVal e As Global.PopUpCompleteEventArgs) Handles myModalPopup.PopUpComplete
        If e.CommandName = "DeleteRedemption" Then
            If e.Result = PopUpCompleteEventArgs.PopUpResult.Yes Then

                'Delete Cart Item
                CartID = CType(e.CommandArgument, Integer)

                ' CartID is set first, which also stores it in ViewState. The grid is rebound
                ' later, in LoadComplete, through the flag set below.
                dashboardPresenter.DeleteCartItem(CartID)

                _cartItemDeleted = True
            End If
        End If
    End Sub

#Region "Interface Properties"
    Public WriteOnly Property LoginUserInformation() As MinoLix.Web.BusinessObjects.UserInformation Implements MinoLix.Web.Views.IMembershipView.LoginUserInformation
        Set(ByVal value As MinoLix.Web.BusinessObjects.UserInformation)
            ' A Nothing value is ignored, which leaves UserID as whatever ViewState already holds.
            If value Is Nothing = False Then
                UserID = value.UserID
                DisplayUserInfo(value)
            End If
        End Set
    End Property

    Public WriteOnly Property LoginResult() As MinoLix.Web.BusinessObjects.UserLogin Implements MinoLix.Web.Views.IMembershipView.LoginResult
        Set(ByVal value As MinoLix.Web.BusinessObjects.UserLogin)

        End Set
    End Property

    Public WriteOnly Property IsExistingUser() As Boolean Implements MinoLix.Web.Views.IMembershipView.IsExistingUser
        Set(ByVal value As Boolean)
            _isExistingUser = value
        End Set
    End Property

    Public WriteOnly Property LoginUserUID() As Integer Implements MinoLix.Web.Views.IDashboardView.LoginUserUID
        Set(ByVal value As Integer)
            ' Assigning through the property rather than the field also stores the value in
            ' ViewState for postbacks.
            UniqueIdentifierID = value
        End Set
    End Property

    Public WriteOnly Property RedemptionInformation() As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.RedemptionInformation) Implements MinoLix.Web.Views.IDashboardView.RedemptionInformation

        Set(ByVal list As System.Collections.Generic.List(Of MinoLix.Web.BusinessObjects.RedemptionInformation))
            gvDashboard.DataSource = list
            ' Binding immediately raises RowCreated and RowDataBound for each row, and each call
            ' replaces the whole grid contents.
            gvDashboard.DataBind()
        End Set

    End Property

    Public Property UserID() As String
        Get
            ' VB treats Nothing as equal to "", so an unset field is also reloaded from ViewState.
            ' On a postback, the first read restores the UserID saved during the initial load.
            If _userID = "" Then
                _userID = CType(ViewState("UserID"), String)
            End If
            Return _userID
        End Get
        Set(ByVal value As String)

            _userID = value
            ViewState("UserID") = value

        End Set
    End Property

    Public Property CartID() As Integer
        Get
            ' A zero field is treated as not yet loaded. When ViewState has no entry, converting
            ' Nothing to Integer gives 0.
            If _cartID = 0 Then
                _cartID = CType(ViewState("CartID"), Integer)
            End If
            Return _cartID
        End Get
        Set(ByVal value As Integer)
            _cartID = value
            ViewState("CartID") = value
        End Set
    End Property

    Public Property UniqueIdentifierID() As Integer
        Get
            ' This follows the same lazy rule as CartID. A genuine value of 0 is re-read from
            ' ViewState on every access and stays 0.
            If _uniqueIdentifierID = 0 Then
                _uniqueIdentifierID = CType(ViewState("UniqueIdentifierID"), Integer)
            End If
            Return _uniqueIdentifierID
        End Get
        Set(ByVal value As Integer)
            _uniqueIdentifierID = value
            ViewState("UniqueIdentifierID") = value
        End Set
    End Property


#End Region

End Class
