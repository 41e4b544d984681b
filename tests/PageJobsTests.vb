Imports Cylaza.Sysatro.CAS.Core

''' <summary>The page's jobs through the running site (./start), one test a job.</summary>
Public Class PageJobsTests

    ''' <summary>Fills the whole footer as a browser posts it: the script posts the footer's totals too.</summary>
    Private Shared Sub Footer(ByVal page As ChartPage, ByVal sTime As String, Optional ByVal sByMouth As String = "", Optional ByVal sUrine As String = "",
                              Optional ByVal sByMouthCode As String = "BYM02")
        ' Control ids are turned into full posted names through page.Name. The name "Milk" and its
        ' code are posted only when a by-mouth value is given. The third-in and output-total
        ' fields repeat the values, and the balance is Val(by mouth) - Val(urine), so "150" and
        ' "90" give "60", while empty values count as 0. Passing an empty sByMouthCode posts a
        ' by-mouth value without its code.
        page.SetFooter("txtFooterTime", sTime, "txtFooterFirstIn", If(sByMouth = "", "", "Milk"), "hdnFooterFirstIn", If(sByMouth = "", "", sByMouthCode),
                       "txtFooterFirstInValue", sByMouth, "txtFooterFirstOutValue", sUrine, "txtObserAndRemark", "",
                       "txtFooterThirdInValue", sByMouth, "txtFooterOutTotalValue", sUrine, "txtFooterBalanceValue", CStr(Val(sByMouth) - Val(sUrine)))
    End Sub

    ''' <summary>
    ''' ImagebtnAdd is an image button, so Click posts its .x and .y coordinates.
    ''' </summary>
    Private Shared Sub AddRow(ByVal page As ChartPage, ByVal sTime As String, ByVal sByMouth As String, ByVal sUrine As String)
        Footer(page, sTime, sByMouth, sUrine)
        page.Click(page.Name("ImagebtnAdd"))
    End Sub

    <Fact>
    Public Sub OpenWithoutSessionGoesToTheSignIn()
        Using client As New Net.Http.HttpClient(New Net.Http.HttpClientHandler With {.AllowAutoRedirect = False})
            Dim response = client.GetAsync(ChartPage.Site & "/NS/IntakeOutputEntryNew.aspx?IpNo=IP1001&Pt_No=PT5001").Result
            Assert.Equal("/SignIn.axd?ReturnUrl=%2fNS%2fIntakeOutputEntryNew.aspx%3fIpNo%3dIP1001%26Pt_No%3dPT5001", response.Headers.Location.OriginalString)
        End Using
    End Sub

    <Fact>
    Public Sub OpenShowsThePatientAndTodaysEntryOfThisUser()
        Dim sIpNo = NewPatient()
        Dim saved = New IntakeOutputBLL().SaveNewInoutEntry(DataLayerTests.NewEntry(sIpNo, "NURSE1", 200))

        Dim page As New ChartPage("NURSE1", sIpNo)
        For Each sShown In {">" & sIpNo & "<", ">PT-TEST<", ">NS 1<", ">Dr. Test<", "Test Patient,    <span>Female /40Y </span>",
                            ">01/12/2026 08:00:00 AM<", ">B-1<", ">By Mouth</span>", ">IV Infusion</span>", ">Drainage</span>", "Normal Saline 0.9%"}
            Assert.Contains(sShown, page.Html)
        Next
        Assert.Equal("61", page.Fields("txt_PatWeight"))
        Assert.Equal(saved.SLNO, page.Fields("hdnDbserialNo"))
        Assert.Equal(2, page.RowButtons("ImageButton1").Count)
        Assert.Equal("200", page.Header("hdnFirstOutTotal"))
        Assert.Empty(New ChartPage("NURSE2", sIpNo).RowButtons("ImageButton1"))
    End Sub

    <Fact>
    Public Sub AddRowAddsItAndTotalsTheGrid()
        Dim page As New ChartPage("NURSE1", NewPatient())
        AddRow(page, "12:05 AM", "150", "90")
        AddRow(page, "12:06 AM", "", "40")

        Assert.Equal(2, page.RowButtons("ImageButton1").Count)
        Assert.Equal("150", page.Header("hdnFirstInTotal"))
        Assert.Equal("130", page.Header("hdnOutTotal"))
        Assert.Equal("20", page.Header("hdnBalanceTotal"))
        Assert.True(page.Shows("CalcInOut();"))
    End Sub

    <Fact>
    Public Sub AddRowRefusesBadRows()
        Dim sIpNo = NewPatient()
        Dim other = DataLayerTests.NewEntry(sIpNo, "NURSE2", 10)
        other.InOutItem(0).INTIME = Date.Today.AddMinutes(3)
        Call New IntakeOutputBLL().SaveNewInoutEntry(other)
        Dim page As New ChartPage("NURSE1", sIpNo)
        AddRow(page, "12:05 AM", "", "90")

        For Each refused In {({"", "", "90", "Time Not selected"}), ({"9.30 AM", "", "90", "Time Format Mismatch"}),
                             ({"11:59 PM", "", "90", "Cannot Add future entry"}), ({"12:03 AM", "", "90", "An Earlier Entry for " & Date.Today.ToString("dd/MM/yyyy") & " 12:03 AM Already exist"}),
                             ({"12:05 AM", "", "40", "Entry for 12:05 AM already set"}), ({"12:07 AM", "", "", "Please Enter Item"})}
            Footer(page, refused(0), refused(1), refused(2))
            page.Click(page.Name("ImagebtnAdd"))
            Assert.True(page.Shows("ShowError('Warning','" & refused(3)), refused(3))
        Next
        ' This posts a by-mouth value with an empty item code.
        Footer(page, "12:07 AM", "100", "", sByMouthCode:="")
        page.Click(page.Name("ImagebtnAdd"))
        Assert.True(page.Shows("ShowError('Warning','Enter By Mouth');"))
        Assert.Single(page.RowButtons("ImageButton1"))
    End Sub

    <Fact>
    Public Sub EditedRowIsUpdatedNotAddedTwice()
        Dim page As New ChartPage("NURSE1", NewPatient())
        AddRow(page, "12:05 AM", "150", "90")
        page.Click(page.RowButtons("ImageButton1")(0))
        Assert.Equal("12:05 AM", page.Fields(page.Name("txtFooterTime")))
        Assert.Equal("90", page.Fields(page.Name("txtFooterFirstOutValue")))
        Assert.Equal("0", page.Header("hdnFirstOutTotal"))

        page.SetFooter("txtFooterFirstOutValue", "120", "txtFooterOutTotalValue", "120", "txtFooterBalanceValue", "30")
        page.Click(page.Name("ImagebtnAdd"))
        Assert.Single(page.RowButtons("ImageButton1"))
        Assert.Equal("120", page.Header("hdnFirstOutTotal"))
    End Sub

    <Fact>
    Public Sub CancelledRowIsHiddenAndLeftOutOfTotalsAndSave()
        Dim sIpNo = NewPatient()
        Dim page As New ChartPage("NURSE1", sIpNo)
        AddRow(page, "12:05 AM", "150", "90")
        AddRow(page, "12:06 AM", "", "40")
        page.Click(page.RowButtons("ImageButton2")(0))

        Assert.Single(page.RowButtons("ImageButton2"))
        Assert.Equal("0", page.Header("hdnFirstInTotal"))
        Assert.Equal("40", page.Header("hdnOutTotal"))
        page.Fields("txt_PatWeight") = "60"
        page.Click("btSave")
        Dim saved = New IntakeOutputBLL().GetPreviousEntryForPatient(sIpNo, "", "", False)
        Assert.Single(saved.Rows.Cast(Of DataRow))
        Assert.Equal("12:06 AM", saved.Rows(0)("INTIME"))
    End Sub

    <Fact>
    Public Sub ClearEmptiesTheFooterAndEndsTheEdit()
        Dim page As New ChartPage("NURSE1", NewPatient())
        AddRow(page, "12:05 AM", "150", "90")
        page.Click(page.RowButtons("ImageButton1")(0))
        page.Click(page.Name("ImagebtnClear"))

        For Each sId In {"txtFooterTime", "txtFooterFirstIn", "hdnFooterFirstIn", "txtFooterFirstInValue", "txtFooterFirstOutValue"}
            Assert.Equal("", page.Fields(page.Name(sId)))
        Next
        Assert.Equal("90", page.Header("hdnFirstOutTotal"))
        AddRow(page, "12:06 AM", "", "40")
        Assert.Equal(2, page.RowButtons("ImageButton1").Count)
    End Sub

    <Fact>
    Public Sub SaveRefusesBadChartsAndStoresAGoodOne()
        Dim sIpNo = NewPatient()
        Dim bll As New IntakeOutputBLL
        Dim page As New ChartPage("NURSE1", sIpNo)
        For Each refused In {({"", "Weight field cannot be empty"}), ({"0", "Weight field cannot be zero or less than zero"}), ({"60", "There are no Entries to save"})}
            page.Fields("txt_PatWeight") = refused(0)
            page.Click("btSave")
            Assert.True(page.Shows("ShowError('Error','" & refused(1) & "')"), refused(1))
        Next

        AddRow(page, "12:05 AM", "150", "90")
        page.Fields("txt_PatWeight") = "60"
        page.Click("btSave")
        Assert.True(page.Shows("$('#divMessage').html('Data Saved')"))
        Dim sSlno = page.Fields("hdnDbserialNo")
        Assert.Equal(sSlno, CStr(bll.GetSumDataForIntakeOutput(sIpNo).Rows(0)("SLNO")))
        Assert.Contains("User: Anna Mathew", page.Html)

        Dim reopened As New ChartPage("NURSE1", sIpNo)
        Assert.Equal(sSlno, reopened.Fields("hdnDbserialNo"))
        AddRow(reopened, "12:06 AM", "", "40")
        reopened.Click("btSave")
        Dim sums = bll.GetSumDataForIntakeOutput(sIpNo)
        Assert.Single(sums.Rows.Cast(Of DataRow))
        Assert.Equal(130.0, sums.Rows(0)("OUTPUT_SUM"))
        Assert.Equal(60.0, bll.GetPreviousEntryForPatient(sIpNo, "", "", False).Rows(0)("WEIGHT"))
    End Sub

    <Fact>
    Public Sub SummaryListsEveryEntryWithItsTotalsAndUser()
        Dim sIpNo = NewPatient()
        Dim bll As New IntakeOutputBLL
        bll.SaveNewInoutEntry(DataLayerTests.NewEntry(sIpNo, "NURSE1", 200))
        bll.SaveNewInoutEntry(DataLayerTests.NewEntry(sIpNo, "NURSE2", 300))

        Dim sSummary = New ChartPage("NURSE1", sIpNo).Html
        For Each sShown In {"<td>" & Date.Today.ToString("dd/MM/yyyy") & " 08:30:00 AM</td>", "<td>Milk</td>", "<td>Vomitus</td>", "User: Anna Mathew", "User: Rahul Nair",
                            "<td style='text-align:right'>650</td>", "Total Patient Intake:1300 ", "Total Patient Output:500<"}
            Assert.Contains(sShown, sSummary)
        Next
        Assert.True(sSummary.IndexOf("User: Anna Mathew") < sSummary.IndexOf("User: Rahul Nair"))
    End Sub

    <Fact>
    Public Sub ItemPickerOffersTheItemsOfItsCategoryContainingTheText()
        Using client As New Net.Http.HttpClient
            Dim response = client.PostAsync(ChartPage.Site & "/NS/IntakeOutputEntryNew.aspx/GetIntakeOutputItems",
                                            New Net.Http.StringContent("{""categKey"":""IVI"",""search"":""A""}", Text.Encoding.UTF8, "application/json")).Result
            Assert.Equal("{""d"":[{""label"":""Normal Saline 0.9%"",""code"":""IVI01""},{""label"":""Ringer Lactate"",""code"":""IVI02""}]}",
                         response.Content.ReadAsStringAsync().Result)
        End Using
    End Sub

End Class
