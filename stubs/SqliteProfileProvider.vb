' Stand-in for ASP.NET's SQL profile provider (it needs SQL Server): keeps each user's profile values in
' the site's database, table Profiles. The members that list or delete profiles are not supported.
Imports System.Configuration
Imports System.Web.Profile
Imports MinoLix.Web.Presenters

Public Class SqliteProfileProvider
    Inherits ProfileProvider

    Public Overrides Property ApplicationName As String

    ''' <summary>
    ''' Each property is read with its own query, and its stored text is converted with
    ''' Convert.ChangeType. ASP.NET's SqlProfileProvider instead reads all of a user's properties
    ''' from one row and deserializes each one as its SerializeAs says.
    ''' </summary>
    Public Overrides Function GetPropertyValues(ByVal context As SettingsContext, ByVal properties As SettingsPropertyCollection) As SettingsPropertyValueCollection
        Dim values As New SettingsPropertyValueCollection
        For Each p As SettingsProperty In properties
            Dim value As New SettingsPropertyValue(p)
            Dim rows = Database.Run("SELECT Value FROM Profiles WHERE UserName = @p0 AND Name = @p1", context("UserName"), p.Name).Rows
            If rows.Count > 0 Then value.PropertyValue = Convert.ChangeType(rows(0)(0), p.PropertyType)
            value.IsDirty = False
            values.Add(value)
        Next
        Return values
    End Function

    Public Overrides Sub SetPropertyValues(ByVal context As SettingsContext, ByVal values As SettingsPropertyValueCollection)
        For Each value As SettingsPropertyValue In values
            If value.IsDirty Then Database.Run("INSERT OR REPLACE INTO Profiles (UserName, Name, Value) VALUES (@p0, @p1, @p2)", context("UserName"), value.Name, value.PropertyValue)
        Next
    End Sub

    ''' <summary>
    ''' ASP.NET's SqlProfileProvider deletes, counts and lists stored profiles. Every such member in
    ''' this stub only throws NotSupportedException.
    ''' </summary>
    Public Overrides Function DeleteProfiles(ByVal profiles As ProfileInfoCollection) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function DeleteProfiles(ByVal usernames() As String) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function DeleteInactiveProfiles(ByVal authenticationOption As ProfileAuthenticationOption, ByVal userInactiveSinceDate As DateTime) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetNumberOfInactiveProfiles(ByVal authenticationOption As ProfileAuthenticationOption, ByVal userInactiveSinceDate As DateTime) As Integer
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetAllProfiles(ByVal authenticationOption As ProfileAuthenticationOption, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function GetAllInactiveProfiles(ByVal authenticationOption As ProfileAuthenticationOption, ByVal userInactiveSinceDate As DateTime, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindProfilesByUserName(ByVal authenticationOption As ProfileAuthenticationOption, ByVal usernameToMatch As String, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function

    Public Overrides Function FindInactiveProfilesByUserName(ByVal authenticationOption As ProfileAuthenticationOption, ByVal usernameToMatch As String, ByVal userInactiveSinceDate As DateTime, ByVal pageIndex As Integer, ByVal pageSize As Integer, ByRef totalRecords As Integer) As ProfileInfoCollection
        Throw New NotSupportedException()
    End Function
End Class
