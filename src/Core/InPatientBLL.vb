Imports Npgsql

Namespace Cylaza.Sysatro.CAS.Core

    Public Class InPatientBLL

        ''' <summary>The inpatient's header: admission, sex, age, name, nursing station, bed and doctor.</summary>
        Public Function GetInPatientInfo(ByVal sIpNo As String) As DataTable
            Return GetDataTable("SELECT admitdate, sex, yearage, monthage, dayage, patientname, nursingstation, bedno, bedcode, doctorname " &
                                "FROM inpatients WHERE ipno = @ipno", New NpgsqlParameter("ipno", sIpNo))
        End Function

    End Class

End Namespace
