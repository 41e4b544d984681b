Imports Cylaza.Sysatro.CAS.Core
Imports Cylaza.Sysatro.CAS.Domain

''' <summary>
''' These tests call the business layer against the real database. Each test uses a fresh patient,
''' so the rows of other tests do not disturb its counts.
''' </summary>
Public Class DataLayerTests

    Private ReadOnly _bll As New IntakeOutputBLL

    ''' <summary>
    ''' Shared so that the page tests can seed the same entry. Its sums agree with its items: intake
    ''' is 150 by mouth plus 500 IV, which is 650, and with dUrine 200 the balance is 650 - 200 =
    ''' 450.
    ''' </summary>
    Friend Shared Function NewEntry(ByVal sIpNo As String, ByVal sUser As String, ByVal dUrine As Double) As IntakeOutputDto
        Dim objDto As New IntakeOutputDto With {.IPNO = sIpNo, .US_CODE = sUser, .MultiHospitalCode = "HO1", .INDATE = Date.Now, .WEIGHT = 61,
            .ORA_SUM = 150, .PAR_SUM = 500, .INTAKE_SUM = 650, .URI_SUM = dUrine, .OUTPUT_SUM = dUrine, .BALANCE = 650 - dUrine}
        objDto.InOutItem.Add(New IntakeOuttakeItemsClass With {.INTIME = Date.Today.AddHours(8.5), .ITEM_OR = "BYM02", .VALUE_ORA = 150,
            .ITEM_PAR = "IVI01", .VALUE_PAR = 500, .IOC_GILOSEOTHERITCODE = "", .IOC_GILOSESTOOL = "Passed", .IOC_REMARKS = "stable"})
        ' This row has no by-mouth or IV item, so its empty codes are stored as NULL, while GLO01
        ' names the other output.
        objDto.InOutItem.Add(New IntakeOuttakeItemsClass With {.INTIME = Date.Today.AddHours(14.25), .ITEM_OR = "", .ITEM_PAR = "",
            .OUT_URINE = dUrine, .IOC_GILOSEOTHERITCODE = "GLO01", .ION_GILOSEOTHER = 30})
        Return objDto
    End Function

    <Fact>
    Public Sub SavedEntryReadsBackWithItsItemsNamesAndFormats()
        Dim sIpNo = NewPatient()
        Dim saved = _bll.SaveNewInoutEntry(NewEntry(sIpNo, "NURSE1", 200))
        Assert.NotEmpty(saved.SLNO)

        ' Each item row is one DataTable row, so two items give two rows even though there is one
        ' entry.
        Dim dt = _bll.GetPreviousEntryForPatient(sIpNo, "", "", False)
        Assert.Equal(2, dt.Rows.Count)
        Dim first = dt.Rows(0), second = dt.Rows(1)
        Assert.Equal(saved.SLNO, CStr(first("SLNO")))
        Assert.Equal("08:30 AM", first("INTIME"))
        ' 14.25 hours is 14:15, which the HH12 format shows as 02:15:00 PM.
        Assert.Equal(Date.Today.ToString("dd/MM/yyyy") & " 02:15:00 PM", second("INDATETIME"))
        Assert.Equal("Milk", first("BymItem"))
        Assert.Equal("Normal Saline 0.9%", first("IVIItem"))
        Assert.Equal(500.0, first("VALUE_PAR"))
        Assert.Equal("Passed", first("IOC_GILOSESTOOL"))
        Assert.True(IsDBNull(second("ITEM_OR")))
        Assert.Equal("Vomitus", second("GILOtherItem"))
        Assert.Equal(200.0, second("OUT_URINE"))
        Assert.Equal("Anna Mathew", second("USC_NAME"))
        Assert.Equal(61.0, first("WEIGHT"))
    End Sub

    <Fact>
    Public Sub SavingWithItsSlnoUpdatesTheEntry()
        Dim sIpNo = NewPatient()
        Dim saved = _bll.SaveNewInoutEntry(NewEntry(sIpNo, "NURSE1", 200))
        Dim again = NewEntry(sIpNo, "NURSE1", 350)
        again.SLNO = saved.SLNO
        again.InOutItem.RemoveAt(0)

        Assert.Equal(saved.SLNO, _bll.SaveNewInoutEntry(again).SLNO)
        Dim sums = _bll.GetSumDataForIntakeOutput(sIpNo)
        Assert.Equal(1, sums.Rows.Count)
        Assert.Equal(350.0, sums.Rows(0)("URI_SUM"))
        Dim items = _bll.GetPreviousEntryForPatient(sIpNo, "", "", False)
        Assert.Equal(1, items.Rows.Count)
        Assert.Equal(350.0, items.Rows(0)("OUT_URINE"))
    End Sub

    <Fact>
    Public Sub SavingWithAnUnknownItemFailsAndStoresNothing()
        Dim sIpNo = NewPatient()
        Dim bad = NewEntry(sIpNo, "NURSE1", 200)
        bad.InOutItem(1).ITEM_OR = "NOSUCH"

        Assert.Null(_bll.SaveNewInoutEntry(bad))
        Assert.Equal(0, _bll.GetSumDataForIntakeOutput(sIpNo).Rows.Count)
    End Sub

    <Fact>
    Public Sub LatestOfUserIsOnlyThatUsersEntryOfToday()
        Dim sIpNo = NewPatient()
        Dim today = _bll.SaveNewInoutEntry(NewEntry(sIpNo, "NURSE1", 100))
        Dim yesterday = NewEntry(sIpNo, "NURSE1", 120)
        yesterday.INDATE = Date.Now.AddDays(-1)
        _bll.SaveNewInoutEntry(yesterday)
        _bll.SaveNewInoutEntry(NewEntry(sIpNo, "NURSE2", 300))

        Dim dt = _bll.GetPreviousEntryForPatient(sIpNo, "", "NURSE1", True)
        Assert.Equal(2, dt.Rows.Count)
        Assert.All(dt.Rows.Cast(Of DataRow), Sub(r) Assert.Equal(today.SLNO, CStr(r("SLNO"))))
        ' A patient with no entries makes the subquery NULL, so no rows come back.
        Assert.Equal(0, _bll.GetPreviousEntryForPatient(NewPatient(), "", "NURSE1", True).Rows.Count)
    End Sub

    <Fact>
    Public Sub SumsComeOnePerEntryInOrder()
        Dim sIpNo = NewPatient()
        Dim first = _bll.SaveNewInoutEntry(NewEntry(sIpNo, "NURSE1", 100))
        Dim second = _bll.SaveNewInoutEntry(NewEntry(sIpNo, "NURSE2", 400))

        Dim dt = _bll.GetSumDataForIntakeOutput(sIpNo)
        Assert.Equal({first.SLNO, second.SLNO}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("SLNO"))))
        Assert.Equal(650.0, dt.Rows(1)("INTAKE_SUM"))
        Assert.Equal(250.0, dt.Rows(1)("BALANCE"))
    End Sub

End Class
