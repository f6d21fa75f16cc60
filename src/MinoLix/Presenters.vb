Imports MinoLix.Web.BusinessObjects
Imports MinoLix.Web.Views

Namespace MinoLix.Web.Presenters

    ''' <summary>
    ''' Fills an IMembershipView from the Users table, pushing results into the view's write-only
    ''' properties instead of returning them.
    ''' </summary>
    Public Class MembershipPresenter
        Private ReadOnly view As IMembershipView

        Public Sub New(ByVal view As IMembershipView)
            Me.view = view
        End Sub

        ' Finds the user by the login's name; LoginUserInformation is Nothing when there is no such user
        Public Sub GetExistingUserInformation(ByVal login As UserLogin)
            Dim user As UserInformation = Nothing

            ' If several rows match, the last row's values win; ToString turns a DBNull column
            ' into an empty string.
            For Each row As DataRow In Query("SELECT * FROM Users WHERE LoginName = @p0", login.LoginName).Rows
                user = New UserInformation With {.UserID = row("UserID").ToString, .FirstName = row("FirstName").ToString,
                    .LastName = row("LastName").ToString, .Address = row("Address").ToString, .ApartmentSuite = row("ApartmentSuite").ToString,
                    .City = row("City").ToString, .State = row("State").ToString, .Zip = row("Zip").ToString, .Phone = row("Phone").ToString}
            Next

            ' Both properties are set on every call, so the view never keeps an earlier user's
            ' data.
            view.IsExistingUser = user IsNot Nothing
            view.LoginUserInformation = user
        End Sub
    End Class

    Public Class DashboardPresenter
        Private ReadOnly view As IDashboardView

        Public Sub New(ByVal view As IDashboardView)
            Me.view = view
        End Sub

        ' Sets LoginUserUID to the user's UniqueIdentifierID, 0 when no user has that UserID
        Public Sub GetUniqueIdentifierID(ByVal userID As String)
            Dim table As DataTable = Query("SELECT UniqueIdentifierID FROM Users WHERE UserID = @p0", userID)
            ' Only the first row is read, and with no row the view gets 0, so callers test for 0
            ' rather than catch an error.
            view.LoginUserUID = If(table.Rows.Count = 0, 0, CInt(table.Rows(0)(0)))
        End Sub

        ' Sets RedemptionInformation to the user's cart items and submitted items, or to one empty row when there are none
        Public Sub GetRedemptionInformation(ByVal userID As String, ByVal uniqueIdentifierID As Integer)
            Dim items As New List(Of RedemptionInformation)

            ' The subquery keeps rows only when the UserID also carries the given
            ' UniqueIdentifierID, so a mismatched pair returns no rows. IFNULL turns a missing
            ' SubmissionID into 0 and a missing date into '1900-01-01', which matches
            ' RedemptionInformation's blank-date default. The last column is 1 for a submitted
            ' item and 0 for a cart item, and it becomes Indicator.
            For Each row As DataRow In Query("SELECT CartID, ClientID, IFNULL(SubmissionID, 0), IFNULL(PurchaseDate, '1900-01-01'), " &
                    "IFNULL(SubmissionDate, '1900-01-01'), SubmissionID IS NOT NULL FROM CartItems WHERE UserID = @p0 " &
                    "AND UserID IN (SELECT UserID FROM Users WHERE UniqueIdentifierID = @p1) ORDER BY CartID", userID, uniqueIdentifierID).Rows
                items.Add(New RedemptionInformation With {.ItemID = CInt(row(0)), .ClientID = CInt(row(1)), .SubmissionID = CInt(row(2)),
                    .PurchaseDate = CDate(row(3)), .SubmissionDate = CDate(row(4)), .Indicator = CInt(row(5))})
            Next

            ' Indicator 2 marks this placeholder, so the view always receives at least one row.
            If items.Count = 0 Then items.Add(New RedemptionInformation With {.Indicator = 2})

            view.RedemptionInformation = items
        End Sub

        ''' <summary>
        ''' Removes the one row with that key; a key that matches nothing deletes nothing.
        ''' </summary>
        Public Sub DeleteCartItem(ByVal cartID As Integer)
            Query("DELETE FROM CartItems WHERE CartID = @p0", cartID)
        End Sub
    End Class

End Namespace
