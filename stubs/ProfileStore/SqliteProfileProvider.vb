' Stand-in for SqlProfileProvider (SQL Server can't be had here): a ProfileProvider that keeps each
' user's profile values in the site's SQLite database (table Profiles), reached through ADO.NET's
' DbProviderFactories. Members that nothing calls throw NotSupportedException.

''' <summary>
''' Profile provider on the site's SQLite database.
''' </summary>
Public Class SqliteProfileProvider
    Inherits ProfileProvider

    Private _connection As ConnectionStringSettings

    ''' <summary>
    ''' ApplicationName is never read from config or used in a query, so profiles here are shared
    ''' across applications, unlike SqlProfileProvider, which keeps them per application.
    ''' </summary>
    Public Overrides Property ApplicationName As String

    Public Overrides Sub Initialize(name As String, config As NameValueCollection)
        _connection = ConfigurationManager.ConnectionStrings(config("connectionStringName"))
        MyBase.Initialize(name, config)
    End Sub

    ''' <summary>
    ''' Opens a command on the database with its values as parameters @p0, @p1, ...
    ''' </summary>
    Private Function Command(sql As String, ParamArray values() As Object) As DbCommand
        Dim connection As DbConnection = DbProviderFactories.GetFactory(_connection.ProviderName).CreateConnection()
        connection.ConnectionString = _connection.ConnectionString
        connection.Open()
        Dim cmd As DbCommand = connection.CreateCommand()
        cmd.CommandText = sql
        For i As Integer = 0 To values.Length - 1
            Dim parameter As DbParameter = cmd.CreateParameter()
            parameter.ParameterName = "@p" & i
            parameter.Value = values(i)
            cmd.Parameters.Add(parameter)
        Next
        Return cmd
    End Function

    Public Overrides Function GetPropertyValues(context As SettingsContext, collection As SettingsPropertyCollection) As SettingsPropertyValueCollection
        Dim stored As New Dictionary(Of String, String)
        Using cmd As DbCommand = Command("SELECT PropertyName, PropertyValue FROM Profiles WHERE UserName = @p0", context("UserName"))
            Using reader As DbDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                While reader.Read()
                    stored(reader.GetString(0)) = reader.GetString(1)
                End While
            End Using
        End Using

        Dim values As New SettingsPropertyValueCollection()
        For Each setting As SettingsProperty In collection
            Dim value As New SettingsPropertyValue(setting)
            If stored.ContainsKey(setting.Name) Then
                ' Values are kept as plain text and rebuilt with Convert.ChangeType, ignoring each
                ' property's SerializeAs, unlike SqlProfileProvider, which honours it.
                value.PropertyValue = Convert.ChangeType(stored(setting.Name), setting.PropertyType)
                value.IsDirty = False
            End If
            values.Add(value)
        Next
        Return values
    End Function

    Public Overrides Sub SetPropertyValues(context As SettingsContext, collection As SettingsPropertyValueCollection)
        For Each value As SettingsPropertyValue In collection
            If value.IsDirty Then
                Using cmd As DbCommand = Command("INSERT OR REPLACE INTO Profiles (UserName, PropertyName, PropertyValue) VALUES (@p0, @p1, @p2)",
                                                 context("UserName"), value.Name, Convert.ToString(value.PropertyValue))
                    cmd.ExecuteNonQuery()
                    cmd.Connection.Close()
                End Using
            End If
        Next
    End Sub

#Region "Not supported"
    ''' <summary>
    ''' The members in this region throw, unlike SqlProfileProvider, which deletes, counts and finds
    ''' profiles in its database.
    ''' </summary>
    Public Overrides Function DeleteProfiles(profiles As ProfileInfoCollection) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function DeleteProfiles(usernames() As String) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function DeleteInactiveProfiles(authenticationOption As ProfileAuthenticationOption, userInactiveSinceDate As Date) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetNumberOfInactiveProfiles(authenticationOption As ProfileAuthenticationOption, userInactiveSinceDate As Date) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetAllProfiles(authenticationOption As ProfileAuthenticationOption, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetAllInactiveProfiles(authenticationOption As ProfileAuthenticationOption, userInactiveSinceDate As Date, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindProfilesByUserName(authenticationOption As ProfileAuthenticationOption, usernameToMatch As String, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindInactiveProfilesByUserName(authenticationOption As ProfileAuthenticationOption, usernameToMatch As String, userInactiveSinceDate As Date, pageIndex As Integer, pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function
#End Region

End Class
