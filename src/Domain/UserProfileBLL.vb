Namespace Datamate.Mediware.CAS.Domain
    Public Class UserProfileBLL
        ''' <summary>All users when UserCode is empty, else that user.</summary>
        Public Function GetDatatable(ByVal UserCode As String) As DataTable
            Return DataAccess.GetDataTable("SELECT UserCode, UserName FROM UserProfile WHERE @UserCode = '' OR UserCode = @UserCode",
                                           New MySqlParameter("@UserCode", UserCode))
        End Function
    End Class
End Namespace
