Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' One intake/output entry of an inpatient with its sums and its timed items.
    ''' SLNO is empty for an entry that is not saved yet.
    ''' </summary>
    Public Class IntakeOutputDto
        Public Property SLNO As String
        Public Property IPNO As String
        Public Property US_CODE As String
        Public Property MultiHospitalCode As String
        Public Property INDATE As DateTime
        Public Property WEIGHT As Double
        Public Property ORA_SUM As Double
        Public Property PAR_SUM As Double
        Public Property INTAKE_SUM As Double
        Public Property ISN_BLADDER As Double
        Public Property URI_SUM As Double
        Public Property ISN_GILOSERYANTUBE As Double
        Public Property ISN_GILOSEOTHER As Double
        Public Property DRAIN_SUM As Double
        Public Property OUTPUT_SUM As Double
        Public Property BALANCE As Double
        Public Property InOutItem As New List(Of IntakeOuttakeItemsClass)
    End Class

End Namespace
