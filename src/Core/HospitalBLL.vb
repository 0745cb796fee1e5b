Namespace Cylaza.Mediware.CAS.Core
    Public Class HospitalBLL
        ''' <summary>
        ''' Builds one DTO per hospital row, ordered by hospitalcode. Criteria is not read, and a
        ''' NULL centralhospital makes Field(Of Boolean) throw.
        ''' </summary>
        Public Function Retrieve(ByVal criteria As Criteria) As List(Of HospitalDto)
            Return GetTable("SELECT centralhospital FROM hospital ORDER BY hospitalcode").AsEnumerable().
                Select(Function(row) New HospitalDto With {.CentralHospital = row.Field(Of Boolean)("centralhospital")}).ToList()
        End Function

        Public Function RetrieveAsDt() As DataTable
            ' Returns the code and name of each hospital, ordered by name.
            Return GetTable("SELECT hospitalcode, hospitalname FROM hospital ORDER BY hospitalname")
        End Function
    End Class
End Namespace
