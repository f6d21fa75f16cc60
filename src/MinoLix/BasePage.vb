Namespace MinoLix.Web.UI

    Public Class BasePage
        Inherits System.Web.UI.Page

        Private _profile As WebsiteProfile

        ' The signed-in user's website profile, loaded once per request
        Public ReadOnly Property Profile As WebsiteProfile
            Get
                If _profile Is Nothing Then _profile = New WebsiteProfile(User.Identity.Name)
                Return _profile
            End Get
        End Property

    End Class

End Namespace
