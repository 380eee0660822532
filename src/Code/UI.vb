Namespace MinoLix.Web.UI

    ''' <summary>
    ''' Base class of the site's pages.
    ''' </summary>
    Public Class BasePage
        Inherits System.Web.UI.Page
    End Class

    ''' <summary>
    ''' The signed-in user's profile: the cart and promotion in progress and the last submission.
    ''' </summary>
    Public Class ProfileCommon
        Inherits System.Web.Profile.ProfileBase

        Public Property CartID As Integer
            Get
                Return GetPropertyValue("CartID")
            End Get
            Set(value As Integer)
                SetPropertyValue("CartID", value)
            End Set
        End Property

        Public Property PromotionID As Integer
            Get
                Return GetPropertyValue("PromotionID")
            End Get
            Set(value As Integer)
                SetPropertyValue("PromotionID", value)
            End Set
        End Property

        Public Property SubmissionID As Integer
            Get
                Return GetPropertyValue("SubmissionID")
            End Get
            Set(value As Integer)
                SetPropertyValue("SubmissionID", value)
            End Set
        End Property
    End Class

End Namespace
