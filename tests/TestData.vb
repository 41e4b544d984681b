Imports System.Configuration
Imports Npgsql

''' <summary>A fresh inpatient of the tests' own for each test, so that no test sees another's entries.</summary>
Public Module TestData

    Public Function NewPatient() As String
        Dim sIpNo = "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Execute("INSERT INTO inpatients VALUES (@ipno, 'PT-TEST', 'Test Patient', 'F', 40, NULL, NULL, '2026-12-01 08:00', 'NS 1', 'B-1', 'B1', 'Dr. Test')", sIpNo)
        Return sIpNo
    End Function

    Public Sub Execute(ByVal sSql As String, ByVal sIpNo As String)
        Using con As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
            con.Open()
            Using cmd As New NpgsqlCommand(sSql, con)
                cmd.Parameters.AddWithValue("ipno", sIpNo)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

End Module
