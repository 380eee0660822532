Namespace MinoLix.Web.Presenters

    ''' <summary>
    ''' The site's database, reached through ADO.NET's provider factories with the ObsaliaDB
    ''' connection string.
    ''' </summary>
    Friend Module Database

        ''' <summary>
        ''' Opens a command with its values as parameters @p0, @p1, ...
        ''' </summary>
        Private Function Command(sql As String, values() As Object) As DbCommand
            Dim settings As ConnectionStringSettings = ConfigurationManager.ConnectionStrings("ObsaliaDB")
            Dim connection As DbConnection = DbProviderFactories.GetFactory(settings.ProviderName).CreateConnection()
            connection.ConnectionString = settings.ConnectionString
            connection.Open()
            Dim cmd As DbCommand = connection.CreateCommand()
            cmd.CommandText = sql
            For i As Integer = 0 To values.Length - 1
                Dim parameter As DbParameter = cmd.CreateParameter()
                parameter.ParameterName = "@p" & i
                parameter.Value = If(values(i), DBNull.Value)
                cmd.Parameters.Add(parameter)
            Next
            Return cmd
        End Function

        ''' <summary>
        ''' Runs a query; closing the reader closes its connection.
        ''' </summary>
        Function Query(sql As String, ParamArray values() As Object) As DbDataReader
            Return Command(sql, values).ExecuteReader(CommandBehavior.CloseConnection)
        End Function

        ''' <summary>
        ''' Runs a statement and returns the first value it selects.
        ''' </summary>
        Function Scalar(sql As String, ParamArray values() As Object) As Object
            Using cmd As DbCommand = Command(sql, values)
                Scalar = cmd.ExecuteScalar()
                cmd.Connection.Close()
            End Using
        End Function

        ''' <summary>
        ''' Runs a statement and returns the number of rows it changed.
        ''' </summary>
        Function Execute(sql As String, ParamArray values() As Object) As Integer
            Using cmd As DbCommand = Command(sql, values)
                Execute = cmd.ExecuteNonQuery()
                cmd.Connection.Close()
            End Using
        End Function

    End Module

    ''' <summary>
    ''' Reads the site's users for a membership view.
    ''' </summary>
    Public Class MembershipPresenter
        Private _view As IMembershipView

        Public Sub New(view As IMembershipView)
            _view = view
        End Sub

        ''' <summary>
        ''' Sets the view's user information for the login name; Nothing when there is no such user.
        ''' </summary>
        Public Sub GetExistingUserInformation(login As UserLogin)
            Dim user As UserInformation = Nothing
            Using reader As DbDataReader = Query("SELECT UserID, EmailAddress, FirstName, LastName, Address, ApartmentSuite, City, State, Zip FROM Users WHERE LoginName = @p0", login.LoginName)
                If reader.Read() Then
                    user = New UserInformation() With {.UserID = reader("UserID"), .EmailAddress = reader("EmailAddress"),
                        .FirstName = reader("FirstName"), .LastName = reader("LastName"), .Address = reader("Address"),
                        .ApartmentSuite = reader("ApartmentSuite"), .City = reader("City"), .State = reader("State"), .Zip = reader("Zip")}
                End If
            End Using
            _view.LoginUserInformation = user
            _view.IsExistingUser = user IsNot Nothing
            _view.LoginUserUID = If(user Is Nothing, 0, user.UserID)
        End Sub
    End Class

    ''' <summary>
    ''' Loads and saves the Terms and Conditions step of a cart.
    ''' </summary>
    Public Class Step3Presenter
        Private _view As IStep3View

        Public Sub New(view As IStep3View)
            _view = view
        End Sub

        ''' <summary>
        ''' Sets the view's terms text for the promotion; empty when it has none.
        ''' </summary>
        Public Sub GetTermsAndConditions(promotionID As Integer)
            _view.GetTermsAndConditions = New WebsiteInformation() With {
                .TermsAndConditions = Convert.ToString(Scalar("SELECT TermsAndConditions FROM Promotions WHERE PromotionID = @p0", promotionID))}
        End Sub

        ''' <summary>
        ''' Sets the view's soccer league; Nothing when there is no league with that ID.
        ''' </summary>
        Public Sub GetSoccerLeagueDetails(slid As Integer)
            Dim league As SoccerLeague = Nothing
            Using reader As DbDataReader = Query("SELECT LeagueStartDate, LeagueEndDate, PostmarkDate FROM SoccerLeagues WHERE SoccerLeagueID = @p0", slid)
                If reader.Read() Then
                    league = New SoccerLeague() With {.LeagueStartDate = reader.GetDateTime(0), .LeagueEndDate = reader.GetDateTime(1), .PostmarkDate = reader.GetDateTime(2)}
                End If
            End Using
            _view.SoccerLeagueDetails = league
        End Sub

        ''' <summary>
        ''' Sets the view's saved values of the cart; empty values when there is no such cart.
        ''' </summary>
        Public Sub LoadSavedData(cartID As Integer)
            Dim values As New Step3Values()
            Using reader As DbDataReader = Query("SELECT CartID, UserID, SubmitMethodID, UploadDocument1, UploadDocument2, UploadDocument3 FROM Carts WHERE CartID = @p0", cartID)
                If reader.Read() Then
                    values.CartID = reader("CartID")
                    values.UserID = reader("UserID")
                    values.SubmitMethodID = reader("SubmitMethodID")
                    values.UploadDocument1 = reader("UploadDocument1")
                    values.UploadDocument2 = reader("UploadDocument2")
                    values.UploadDocument3 = reader("UploadDocument3")
                End If
            End Using
            _view.SavedData = values
        End Sub

        ''' <summary>
        ''' Saves the step's values on the cart; SaveCartID is the cart's ID, or -1 when no cart was updated.
        ''' </summary>
        Public Sub SaveData(values As Step3Values)
            Dim updated As Integer = Execute("UPDATE Carts SET SubmitMethodID = @p1, UploadDocument1 = @p2, UploadDocument2 = @p3, UploadDocument3 = @p4, CreateUser = @p5 WHERE CartID = @p0",
                                             values.CartID, values.SubmitMethodID, values.UploadDocument1, values.UploadDocument2, values.UploadDocument3, values.CreateUser)
            _view.SaveCartID = If(updated > 0, values.CartID, -1)
        End Sub

        ''' <summary>
        ''' Records a submission of the cart and sets the view's result; SubmissionID is -1 when
        ''' the cart does not exist.
        ''' </summary>
        Public Sub SaveSubmission(values As Step3Values, method As AppGlobal.SubmissionMethod, isUserOverridden As Boolean, tbid As Integer, slid As Integer, rbc As String)
            Dim result As New SubmissionInformation() With {.SubmissionID = -1}
            Using reader As DbDataReader = Query("SELECT c.VehicleYear, c.VehicleMake, c.VehicleModel, c.TireModel, c.TireSize, m.MethodName, p.PromotionNumber, l.LeagueName " &
                                                 "FROM Carts c JOIN Promotions p ON p.PromotionID = c.PromotionID LEFT JOIN SubmitMethods m ON m.SubmitMethodID = c.SubmitMethodID " &
                                                 "LEFT JOIN SoccerLeagues l ON l.SoccerLeagueID = @p1 WHERE c.CartID = @p0", values.CartID, slid)
                If Not reader.Read() Then
                    _view.SubmissionResult = result
                    Return
                End If
                With result
                    .VehicleYear = reader("VehicleYear")
                    .VehicleMake = reader("VehicleMake")
                    .VehicleModel = reader("VehicleModel")
                    .TireModel = reader("TireModel")
                    .TireSize = reader("TireSize")
                    .DocumentSubmitMethodType = Convert.ToString(reader("MethodName"))
                    .ObsaliaPromotionNumber = reader("PromotionNumber")
                    .SoccerLeagueName = Convert.ToString(reader("LeagueName"))
                    .SoccerRebateCode = rbc
                End With
            End Using
            result.SubmissionID = Scalar("INSERT INTO Submissions (CartID, SubmissionMethod, IsUserOverridden, TireBrandID, SoccerLeagueID, RebateCode, UserID, CreateUser) " &
                                         "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7); SELECT last_insert_rowid();",
                                         values.CartID, CInt(method), isUserOverridden, tbid, slid, rbc, values.UserID, values.CreateUser)
            _view.SubmissionResult = result
        End Sub
    End Class

End Namespace
