Namespace MinoLix.Web.BusinessObjects

    Public Class UserLogin
        Public Enum Status
            Success
        End Enum

        Public Property LoginName As String
        Public Property LoginStatus As Status
    End Class

    Public Class UserInformation
        Public Property UserID As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property Address As String
        Public Property ApartmentSuite As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
        Public Property Phone As String
    End Class

    Public Class RedemptionInformation
        Public Property ItemID As Integer
        Public Property ClientID As Integer
        Public Property SubmissionID As Integer
        ' A date that is not there is 01/01/1900, which the dashboard shows blank
        Public Property PurchaseDate As Date = #1/1/1900#
        Public Property SubmissionDate As Date = #1/1/1900#
        ' 0 - in the cart, 1 - submitted, 2 - the empty row of a user with no items
        Public Property Indicator As Integer
    End Class

End Namespace
