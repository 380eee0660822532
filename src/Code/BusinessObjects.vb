Namespace MinoLix.Web.BusinessObjects

    ''' <summary>
    ''' A site user's name, address and email address.
    ''' </summary>
    Public Class UserInformation
        Public Property UserID As Integer
        Public Property EmailAddress As String
        Public Property FirstName As String
        Public Property LastName As String
        Public Property Address As String
        Public Property ApartmentSuite As String
        Public Property City As String
        Public Property State As String
        Public Property Zip As String
    End Class

    ''' <summary>
    ''' A login name and the result of its sign-in.
    ''' </summary>
    Public Class UserLogin
        Public Enum Status
            LoginSuccess
        End Enum

        Public Property LoginName As String
        Public Property LoginStatus As Status
    End Class

    ''' <summary>
    ''' Text the site shows for a promotion.
    ''' </summary>
    Public Class WebsiteInformation
        Public Property TermsAndConditions As String
    End Class

    ''' <summary>
    ''' What the Terms and Conditions step saves for a cart.
    ''' </summary>
    Public Class Step3Values
        Public Property CartID As Integer
        Public Property UserID As Integer
        Public Property SubmitMethodID As Integer
        Public Property SubmissionID As Integer
        Public Property UploadDocument1 As String
        Public Property UploadDocument2 As String
        Public Property UploadDocument3 As String
        Public Property CreateUser As String
    End Class

    ''' <summary>
    ''' A recorded submission with the cart data its confirmation email shows.
    ''' </summary>
    Public Class SubmissionInformation
        Public Property SubmissionID As Integer
        Public Property VehicleYear As String
        Public Property VehicleMake As String
        Public Property VehicleModel As String
        Public Property TireModel As String
        Public Property TireSize As String
        Public Property DocumentSubmitMethodType As String
        Public Property ObsaliaPromotionNumber As String
        Public Property SoccerLeagueName As String
        Public Property SoccerRebateCode As String
    End Class

    ''' <summary>
    ''' The dates of a soccer league's promotion.
    ''' </summary>
    Public Class SoccerLeague
        Public Property LeagueStartDate As Date
        Public Property LeagueEndDate As Date
        Public Property PostmarkDate As Date
    End Class

End Namespace
