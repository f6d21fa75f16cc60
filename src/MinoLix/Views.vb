Imports MinoLix.Web.BusinessObjects

Namespace MinoLix.Web.Views

    ''' <summary>
    ''' Write-only properties let a presenter push results into a page without reading page state
    ''' back.
    ''' </summary>
    Public Interface IMembershipView
        WriteOnly Property LoginUserInformation As UserInformation
        WriteOnly Property LoginResult As UserLogin
        WriteOnly Property IsExistingUser As Boolean
    End Interface

    ''' <summary>
    ''' DashboardPresenter sets both; the list always holds at least one element.
    ''' </summary>
    Public Interface IDashboardView
        WriteOnly Property LoginUserUID As Integer
        WriteOnly Property RedemptionInformation As List(Of RedemptionInformation)
    End Interface

End Namespace
