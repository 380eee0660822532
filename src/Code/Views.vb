Namespace MinoLix.Web.Views

    ''' <summary>
    ''' A view that the membership presenter answers with the signed-in user's data.
    ''' </summary>
    Public Interface IMembershipView
        WriteOnly Property LoginUserInformation As UserInformation
        WriteOnly Property LoginResult As UserLogin
        WriteOnly Property IsExistingUser As Boolean
        WriteOnly Property LoginUserUID As Integer
    End Interface

    ''' <summary>
    ''' The Terms and Conditions step, answered by the step 3 presenter.
    ''' </summary>
    Public Interface IStep3View
        WriteOnly Property GetTermsAndConditions As WebsiteInformation
        WriteOnly Property SaveCartID As Integer
        WriteOnly Property SavedData As Step3Values
        WriteOnly Property SubmissionResult As SubmissionInformation
        Property SoccerLeagueDetails As SoccerLeague
    End Interface

End Namespace
