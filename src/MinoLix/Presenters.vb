Imports System.Configuration
Imports System.Data.Common
Imports MinoLix.Web.BusinessObjects
Imports MinoLix.Web.Views

Namespace MinoLix.Web.Presenters

    ''' <summary>Runs SQL on the site's database (connection string RewardsDB); values go in as @p0, @p1, ...</summary>
    Friend Module Database
        Friend Function Run(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim setting = ConfigurationManager.ConnectionStrings("RewardsDB")
            Using connection = DbProviderFactories.GetFactory(setting.ProviderName).CreateConnection()
                connection.ConnectionString = setting.ConnectionString
                connection.Open()
                Dim command = connection.CreateCommand()
                command.CommandText = sql
                For i = 0 To values.Length - 1
                    Dim parameter = command.CreateParameter()
                    parameter.ParameterName = "@p" & i
                    ' A Nothing value is sent as DBNull, so the database sees SQL NULL.
                    parameter.Value = If(values(i), DBNull.Value)
                    command.Parameters.Add(parameter)
                Next
                Dim table As New DataTable
                ' Load reads the whole result before Using closes the connection, so callers can
                ' still use the rows after Run returns.
                table.Load(command.ExecuteReader())
                Return table
            End Using
        End Function
    End Module

    Public Class MembershipPresenter
        Private ReadOnly _view As IMembershipView

        ''' <summary>
        ''' The presenter returns nothing; it writes each result into this view.
        ''' </summary>
        Public Sub New(ByVal view As IMembershipView)
            _view = view
        End Sub

        ''' <summary>Finds the user by login name; an unknown login hands the view Nothing and UID 0.</summary>
        Public Sub GetExistingUserInformation(ByVal login As UserLogin)
            ' If several users share a login name, only the first row returned is used.
            Dim rows = Database.Run("SELECT UserID, UniqueIdentifierID FROM Users WHERE LoginName = @p0", login.LoginName).Rows
            Dim found = rows.Count > 0
            _view.LoginResult = login
            _view.IsExistingUser = found
            _view.LoginUserInformation = If(found, New UserInformation With {.UserID = rows(0)("UserID")}, Nothing)
            ' With no matching row, UniqueIdentifierID is read from nowhere and the view gets 0
            ' together with a Nothing user.
            _view.LoginUserUID = If(found, rows(0)("UniqueIdentifierID"), 0)
        End Sub
    End Class

    Public Class DashboardPresenter
        Private ReadOnly _view As IDashboardView

        Public Sub New(ByVal view As IDashboardView)
            _view = view
        End Sub

        ''' <summary>Sets the view's UniqueIdentifierID; 0 when the user does not exist.</summary>
        Public Sub GetUniqueIdentifierID(ByVal userID As String)
            Dim rows = Database.Run("SELECT UniqueIdentifierID FROM Users WHERE UserID = @p0", userID).Rows
            ' Column 0 is UniqueIdentifierID, the only column selected.
            _view.UniqueIdentifierID = If(rows.Count > 0, rows(0)(0), 0)
        End Sub

        ''' <summary>Hands the view the user's claims, oldest first.</summary>
        Public Sub GetRedemptionInformation(ByVal userID As String, ByVal uniqueIdentifierID As Integer)
            Dim claims As New List(Of RedemptionInformation)
            For Each row As DataRow In Database.Run("SELECT * FROM Redemptions WHERE UserID = @p0 ORDER BY SubmissionID", userID).Rows
                ' ToString turns a NULL brand, date or status into an empty string. SubmissionID
                ' and Indicator are cast straight to Integer, so a NULL in either column would
                ' fail the conversion.
                claims.Add(New RedemptionInformation With {.SubmissionID = row("SubmissionID"), .MichBrandID = row("MichBrandID").ToString(),
                    .Indicator = row("Indicator"), .RedemptionDate = row("RedemptionDate").ToString(), .Status = row("Status").ToString()})
            Next
            _view.RedemptionInformation = claims
        End Sub

        Public Sub DeleteCartItem(ByVal cartID As Integer)
            ' This deletes the claim whose SubmissionID equals cartID. If no row matches, nothing
            ' changes and nothing is reported.
            Database.Run("DELETE FROM Redemptions WHERE SubmissionID = @p0", cartID)
        End Sub
    End Class

End Namespace
