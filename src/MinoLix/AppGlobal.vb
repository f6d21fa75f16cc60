Namespace MinoLix.Web

    Public Module AppGlobal

        ' Puts the website's profile properties back to 0 and keeps the cleared profile
        Public Sub ClearWebsiteProfileProperties(ByVal profile As WebsiteProfile)
            profile.CartID = 0
            profile.SubmissionID = 0
            profile.Save()
        End Sub

    End Module

    ' The signed-in user's website profile, kept in the site's database under the login name
    Public Class WebsiteProfile
        Private ReadOnly loginName As String

        Public Property CartID As Integer
        Public Property SubmissionID As Integer

        Public Sub New(ByVal loginName As String)
            Me.loginName = loginName
            For Each row As DataRow In Query("SELECT CartID, SubmissionID FROM Profiles WHERE LoginName = @p0", loginName).Rows
                CartID = CInt(row(0))
                SubmissionID = CInt(row(1))
            Next
        End Sub

        Public Sub Save()
            Query("INSERT OR REPLACE INTO Profiles (LoginName, CartID, SubmissionID) VALUES (@p0, @p1, @p2)", loginName, CartID, SubmissionID)
        End Sub
    End Class

End Namespace
