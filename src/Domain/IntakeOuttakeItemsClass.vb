Namespace Cylaza.Sysatro.CAS.Domain

    ''' <summary>
    ''' One timed row of an intake/output entry. Item codes are empty where no item was picked.
    ''' </summary>
    Public Class IntakeOuttakeItemsClass
        Public Property INTIME As DateTime
        Public Property ITEM_OR As String
        Public Property VALUE_ORA As Double
        Public Property ITEM_PAR As String
        Public Property VALUE_PAR As Double
        Public Property ION_BLADDER As Double
        Public Property OUT_URINE As Double
        Public Property ION_GILOSERYANTUBE As Double
        Public Property IOC_GILOSEOTHERITCODE As String
        Public Property ION_GILOSEOTHER As Double
        Public Property IOC_GILOSESTOOL As String
        Public Property ION_DRAIN As Double
        Public Property IOC_REMARKS As String
    End Class

End Namespace
