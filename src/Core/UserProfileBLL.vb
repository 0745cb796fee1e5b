Namespace Cylaza.Mediware.CAS.Core
    Public Class UserProfileBLL
        ' The clinics of the user.
        Public Function GetUserGroups(ByVal userCode As String) As DataTable
            ' Returns one row per clinic the user is linked to in user_clinic, ordered by
            ' description; an unknown user gives an empty table.
            Return GetTable("SELECT c.mh_code, c.mhc_desc FROM user_clinic u JOIN clinic c ON c.mh_code = u.mh_code" &
                " WHERE u.user_code = @p0 ORDER BY c.mhc_desc", userCode)
        End Function
    End Class
End Namespace
