Imports Cylaza.Sysatro.CAS.Domain
Imports Cylaza.Sysatro.CAS.Core
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Partial Class NS_IntakeOutputEntry : Inherits System.Web.UI.Page

    ''' <summary>
    ''' Runs an intake/output chart entry page for one in-patient, named by the IpNo and Pt_No query
    ''' values. Each grid row lives in hidden inputs inside a rptr_InOutEntry item. AddRow and
    ''' CancelRow rebuild a DataTable from those inputs and rebind, while EditRow and ClearRow only
    ''' move values into or out of the footer inputs. After each change CalculateSumTotal writes
    ''' column totals into hidden inputs of the header item. Save then reads those totals and the
    ''' uncancelled rows into one IntakeOutputDto. The saved history table is regenerated as HTML on
    ''' every request, and _genFun supplies the formatting, logging, session and client-script
    ''' helpers.
    ''' </summary>
    Private _genFun As New GenFunction

#Region "Functions"
    ''' <summary>
    ''' Fills the patient banner from the first row that GetInPatientInfo returns for the IpNo query
    ''' value. It also copies Pt_No and IpNo into hidden inputs so they survive postbacks. Page_Load
    ''' calls it only on the first request. Any exception is logged and swallowed, including a
    ''' missing query value (ToString on Nothing) or an empty result table (Rows(0) out of range),
    ''' so the banner may be left partly filled rather than the page failing.
    ''' </summary>
    Private Sub LoadInPatientInfo()
        Dim dtPT As DataTable
        Dim objInPtBll As InPatientBLL
        Try

            objInPtBll = New InPatientBLL

            dtPT = objInPtBll.GetInPatientInfo(Request.QueryString("IpNo").ToString())
            divLbl_pId.InnerText = Request.QueryString("Pt_No").ToString()
            hdnpatNo.Value = Request.QueryString("Pt_No").ToString
            divLbl_IpNo.InnerText = Request.QueryString("IpNo").ToString()
            hdnInpatNo.Value = Request.QueryString("IpNo").ToString()
            ' The admit date is written day-first with a 12-hour clock and AM/PM marker, the same
            ' day-first style used for entry dates elsewhere on the page.
            divLbl_AdmitDate.InnerText = _genFun.GetDateString(dtPT.Rows(0)("AdmitDate"), "dd/MM/yyyy hh:mm:ss tt")
            ' The profile is a span holding the gender text from _genFun, a slash, and only the
            ' age parts whose columns are not null. For example, YearAge 45, MonthAge null and
            ' DayAge 3 produce the gender followed by " /45Y 3D".
            Dim strProfile As String = "<span>"
            strProfile &= _genFun.GetGender(CStr(dtPT.Rows(0)("Sex"))) + " /"
            If Not IsDBNull(dtPT.Rows(0)("YearAge")) Then
                strProfile &= dtPT.Rows(0)("YearAge").ToString + "Y "
            End If
            If Not IsDBNull(dtPT.Rows(0)("MonthAge")) Then
                strProfile &= dtPT.Rows(0)("MonthAge").ToString + "M "
            End If
            If Not IsDBNull(dtPT.Rows(0)("DayAge")) Then
                strProfile &= dtPT.Rows(0)("DayAge").ToString + "D"
            End If
            strProfile &= "</span>"
            ' The patient name goes through HtmlText because it is joined to markup and assigned
            ' to InnerHtml; the profile span is added after it as markup.
            divLbl_PatientName.InnerHtml = HtmlText(dtPT.Rows(0)("PatientName")) & ",    " & strProfile
            ' Each optional banner field is written only when its column is not null; otherwise
            ' the element keeps whatever its markup holds.
            If Not IsDBNull(dtPT.Rows(0)("NursingStation")) Then
                divLbl_NursingStation.InnerText = CStr(dtPT.Rows(0)("NursingStation"))
            End If
            If Not IsDBNull(dtPT.Rows(0)("BedNo")) Then
                divLbl_BedNo.InnerText = CStr(dtPT.Rows(0)("BedNo"))

            End If
            If Not IsDBNull(dtPT.Rows(0)("BedCode")) Then
                hdnBedCode.Value = CStr(dtPT.Rows(0)("BedCode"))
            End If
            If Not IsDBNull(dtPT.Rows(0)("DoctorName")) Then
                div_Doctor.InnerText = CStr(dtPT.Rows(0)("DoctorName"))
            End If
        Catch ex As Exception
            ' Logs the method name, the exception message and the raw request URL through _genFun.
            ' The exception is not rethrown, so Page_Load carries on and builds the grid.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
        End Try
    End Sub

#End Region

#Region "Common Function"

    ''' <summary>
    ''' Builds the first grid shown to the user from the entries that GetPreviousEntryForPatient
    ''' returns for this IpNo and the signed-in user code. The column list is built again in
    ''' rptr_InOutEntry_ItemCommand, where each column is read back from the item's hidden input
    ''' with the matching hdn_ name. Both lists must therefore stay identical when a column is added
    ''' or renamed.
    ''' </summary>
    Private Sub InitializeRepeater()
        Dim dtRepeaterHeader = New DataTable
        Dim objNs_Bll As IntakeOutputBLL
        Dim dt As DataTable
        Dim drNew As DataRow

        objNs_Bll = New IntakeOutputBLL

        'Define columns for header df data
        dtRepeaterHeader.Columns.Add("ItemSlno")
        dtRepeaterHeader.Columns.Add("DbSlno")
        dtRepeaterHeader.Columns.Add("Saved")
        dtRepeaterHeader.Columns.Add("Cancel")
        dtRepeaterHeader.Columns.Add("InOutTime")
        dtRepeaterHeader.Columns.Add("ByMouthItemName")
        dtRepeaterHeader.Columns.Add("ByMouthItemCode")
        dtRepeaterHeader.Columns.Add("ByMouthItemVal")
        dtRepeaterHeader.Columns.Add("IVItemName")
        dtRepeaterHeader.Columns.Add("IVItemCode")
        dtRepeaterHeader.Columns.Add("IVItemVal")
        dtRepeaterHeader.Columns.Add("TotalIn")
        dtRepeaterHeader.Columns.Add("BladderIrreg")
        dtRepeaterHeader.Columns.Add("UrineOutVal")
        dtRepeaterHeader.Columns.Add("GILossRyansTube")
        dtRepeaterHeader.Columns.Add("GILossOtherItemName")
        dtRepeaterHeader.Columns.Add("GILossOtherItemCode")
        dtRepeaterHeader.Columns.Add("GILossOtherValue")
        dtRepeaterHeader.Columns.Add("GILossStool")
        dtRepeaterHeader.Columns.Add("DrainOutVal")
        dtRepeaterHeader.Columns.Add("TotalOut")
        dtRepeaterHeader.Columns.Add("InOutBal")
        dtRepeaterHeader.Columns.Add("InOutRemarks")


        'Fill df data with latest values
        dt = objNs_Bll.GetPreviousEntryForPatient(Request("IpNo"), "", CStr(Session("UserCode")), True)

        If dt.Rows.Count > 0 Then
            ' hdnDbserialNo takes SLNO from the first returned row, and Save later sends it as the
            ' DTO's SLNO. The weight is rounded to a whole number with Math.Round's
            ' round-half-to-even rule, so 62.5 becomes 62 and 62.6 becomes 63. A null weight shows
            ' 0, which ValidatePage rejects until the user types a weight.
            hdnDbserialNo.Value = dt.Rows(0)("SLNO")
            If Not IsDBNull(dt.Rows(0)("WEIGHT")) Then
                txt_PatWeight.Value = CStr(Math.Round(Val(dt.Rows(0)("WEIGHT"))))
            Else
                txt_PatWeight.Value = CStr(0)
            End If

            ' Each returned row becomes one grid row marked Saved = Y and not cancelled. Amounts
            ' are read with Val into Integer locals, so a stored 12.5 counts as 12 in the row sums
            ' while the cell keeps the original value. Null or non-numeric amounts count as 0.
            For iRowCount As Integer = 0 To dt.Rows.Count - 1

                ''''''for In then Out Summation
                Dim In_By_Mouth As Integer = 0, In_IV As Integer = 0, Out_Urine_Values As Integer = 0, Out_Gi_Aspiration_Values As Integer = 0, Out_Gi_Other_Values As Integer = 0, Out_Drain_Values As Integer = 0, In_BladderIrrs_Values As Integer = 0

                drNew = dtRepeaterHeader.NewRow()
                drNew("ItemSlno") = dt.Rows(iRowCount)("INSLNO")
                drNew("DbSlno") = dt.Rows(iRowCount)("SLNO")
                drNew("Saved") = "Y"
                drNew("Cancel") = ""
                drNew("InOutTime") = dt.Rows(iRowCount)("INTIME")

                ' The by-mouth item, code and value are filled only when the item code is not
                ' null; otherwise all three are blank strings and the amount adds nothing to the
                ' row sums. The IV, GI other and other columns below follow the same null-to-blank
                ' pattern.
                If Not IsDBNull(dt.Rows(iRowCount)("ITEM_OR")) Then
                    drNew("ByMouthItemName") = dt.Rows(iRowCount)("BymItem")
                    drNew("ByMouthItemCode") = dt.Rows(iRowCount)("ITEM_OR")
                    drNew("ByMouthItemVal") = dt.Rows(iRowCount)("VALUE_ORA")
                    In_By_Mouth = Val(dt.Rows(iRowCount)("VALUE_ORA"))
                Else
                    drNew("ByMouthItemName") = ""
                    drNew("ByMouthItemCode") = ""
                    drNew("ByMouthItemVal") = ""
                End If


                If Not IsDBNull(dt.Rows(iRowCount)("ITEM_PAR")) Then
                    drNew("IVItemName") = dt.Rows(iRowCount)("IVIItem")
                    drNew("IVItemCode") = dt.Rows(iRowCount)("ITEM_PAR")
                    drNew("IVItemVal") = dt.Rows(iRowCount)("VALUE_PAR")
                    In_IV = Val(dt.Rows(iRowCount)("VALUE_PAR"))
                Else
                    drNew("IVItemName") = ""
                    drNew("IVItemCode") = ""
                    drNew("IVItemVal") = ""
                End If

                ' TotalIn covers only the by-mouth and IV amounts. Bladder irrigation is kept out
                ' of it but is added into InOutBal below.
                drNew("TotalIn") = In_By_Mouth + In_IV

                If Not IsDBNull(dt.Rows(iRowCount)("ION_BLADDER")) Then
                    drNew("BladderIrreg") = dt.Rows(iRowCount)("ION_BLADDER")
                    In_BladderIrrs_Values = Val(dt.Rows(iRowCount)("ION_BLADDER"))
                Else
                    drNew("BladderIrreg") = ""
                End If


                If Not IsDBNull(dt.Rows(iRowCount)("OUT_URINE")) Then
                    drNew("UrineOutVal") = dt.Rows(iRowCount)("OUT_URINE")
                    Out_Urine_Values = Val(dt.Rows(iRowCount)("OUT_URINE"))
                Else
                    drNew("UrineOutVal") = ""
                End If

                If Not IsDBNull(dt.Rows(iRowCount)("ION_GILOSERYANTUBE")) Then
                    drNew("GILossRyansTube") = dt.Rows(iRowCount)("ION_GILOSERYANTUBE")
                    Out_Gi_Aspiration_Values = Val(dt.Rows(iRowCount)("ION_GILOSERYANTUBE"))
                Else
                    drNew("GILossRyansTube") = ""
                End If


                If Not IsDBNull(dt.Rows(iRowCount)("IOC_GILOSEOTHERITCODE")) Then
                    drNew("GILossOtherItemName") = dt.Rows(iRowCount)("GILOtherItem")
                    drNew("GILossOtherItemCode") = dt.Rows(iRowCount)("IOC_GILOSEOTHERITCODE")
                    drNew("GILossOtherValue") = dt.Rows(iRowCount)("ION_GILOSEOTHER")
                    Out_Gi_Other_Values = Val(dt.Rows(iRowCount)("ION_GILOSEOTHER"))
                Else
                    drNew("GILossOtherItemName") = ""
                    drNew("GILossOtherItemCode") = ""
                    drNew("GILossOtherValue") = ""
                End If
                ' Stool is free text and takes no part in any sum.
                If Not IsDBNull(dt.Rows(iRowCount)("IOC_GILOSESTOOL")) Then
                    drNew("GILossStool") = dt.Rows(iRowCount)("IOC_GILOSESTOOL")
                Else
                    drNew("GILossStool") = ""
                End If
                If Not IsDBNull(dt.Rows(iRowCount)("ION_DRAIN")) Then
                    drNew("DrainOutVal") = dt.Rows(iRowCount)("ION_DRAIN")
                    Out_Drain_Values = Val(dt.Rows(iRowCount)("ION_DRAIN"))
                Else
                    drNew("DrainOutVal") = ""
                End If

                drNew("TotalOut") = Out_Urine_Values + Out_Gi_Aspiration_Values + Out_Gi_Other_Values + Out_Drain_Values

                ' Worked example: by mouth 200, IV 500, bladder 1000, urine 900, Ryle's tube 100,
                ' other 0 and drain 50 give TotalIn 700, TotalOut 1050 and InOutBal 700 + 1000 -
                ' 1050 = 650. Save applies the same formula to the whole sheet.
                drNew("InOutBal") = In_By_Mouth + In_IV + In_BladderIrrs_Values - (Out_Urine_Values + Out_Gi_Aspiration_Values + Out_Gi_Other_Values + Out_Drain_Values)
                drNew("InOutRemarks") = dt.Rows(iRowCount)("IOC_REMARKS")

                dtRepeaterHeader.Rows.Add(drNew)
            Next

        End If
        ' The grid is bound even when no rows came back. The header and footer items are still
        ' created, which SetHeaderForIntakeOutputEntryTable, CalculateSumTotal and the footer
        ' commands need because they find those items by position.
        rptr_InOutEntry.DataSource = dtRepeaterHeader
        rptr_InOutEntry.DataBind()

        ' Totals are computed only when rows exist. With an empty grid the header total inputs
        ' keep their markup values, and CalcInOut is not requested.
        If dtRepeaterHeader.Rows.Count > 0 Then
            CalculateSumTotal()
        End If

    End Sub

    ''' <summary>
    ''' Copies the category captions and keys from the first row of GetInTakeOutputMaster into the
    ''' header item, the first control of the repeater. It runs from PreRender on every request
    ''' because each DataBind recreates the header item, which would otherwise lose these values.
    ''' With no master row the header is left as the markup made it.
    ''' </summary>
    Private Sub SetHeaderForIntakeOutputEntryTable()
        Dim dtHeader As DataTable
        Dim objNs_Bll As IntakeOutputBLL
        objNs_Bll = New IntakeOutputBLL
        dtHeader = objNs_Bll.GetInTakeOutputMaster("")

        If dtHeader.Rows.Count > 0 Then
            With rptr_InOutEntry.Controls(0).Controls(0)
                CType(.FindControl("lblFirstIn"), Label).Text = dtHeader.Rows(0)("FirstInCateg")
                CType(.FindControl("hdnFirstIn"), HtmlInputHidden).Value = dtHeader.Rows(0)("FirstInKey")
                CType(.FindControl("lblSecondIn"), Label).Text = dtHeader.Rows(0)("SecondInCateg")
                CType(.FindControl("hdnSecondIn"), HtmlInputHidden).Value = dtHeader.Rows(0)("SecondInKey")
                CType(.FindControl("lblThirdIn"), Label).Text = dtHeader.Rows(0)("ThirdInCateg")
                CType(.FindControl("hdnThirdIn"), HtmlInputHidden).Value = dtHeader.Rows(0)("ThirdInKey")
                CType(.FindControl("lblFirstOut"), Label).Text = dtHeader.Rows(0)("FirstOutCateg")
                CType(.FindControl("hdnFirstOut"), HtmlInputHidden).Value = dtHeader.Rows(0)("FirstOutKey")
                CType(.FindControl("lblSecondOut"), Label).Text = dtHeader.Rows(0)("SecondOutCateg")
                CType(.FindControl("hdnSecondOut"), HtmlInputHidden).Value = dtHeader.Rows(0)("SecondOutKey")
                CType(.FindControl("lblThirdOut"), Label).Text = dtHeader.Rows(0)("ThirdOutCateg")
                CType(.FindControl("hdnThirdOut"), HtmlInputHidden).Value = dtHeader.Rows(0)("ThirdOutKey")
                CType(.FindControl("lblFourthOut"), Label).Text = dtHeader.Rows(0)("FourthOutCateg")
                CType(.FindControl("hdnFourthOut"), HtmlInputHidden).Value = dtHeader.Rows(0)("FourthOutKey")
                ' The date input is reset to today, in day/month/year form with the invariant
                ' culture, on every render. Save reads the posted date during the click event,
                ' before PreRender runs, so a changed date still applies to that save. The field
                ' then shows today again on the returned page.
                CType(.FindControl("txtDate"), HtmlInputText).Value = Date.Now.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
            End With
        End If
    End Sub
    Private Sub InitializeHistoryRepeater()

    End Sub

    ''' <summary>
    ''' Sums the amounts held in every grid item's hidden inputs, writes them into the header's
    ''' hidden total inputs, and then registers the CalcInOut client call. Rows flagged C and the
    ''' row whose ItemSlno equals ExcludeRowSlno are left out; EditRow passes the row it has just
    ''' copied into the footer. Example: items 1 (by mouth 200), 2 (by mouth 100, cancelled) and 3
    ''' (by mouth 50), called with "3", give a by-mouth total of 200.
    ''' </summary>
    Private Sub CalculateSumTotal(Optional ExcludeRowSlno As String = "")
        Dim Total_In_By_Mouth As Integer = 0
        Dim Total_In_IV As Integer = 0
        Dim Total_In_Total As Integer = 0
        Dim Total_Out_Urine As Integer = 0
        Dim Total_Out_Gi_Aspiration As Integer = 0
        Dim Total_Out_Gi_Other As Integer = 0
        Dim Total_Out_Drain As Integer = 0
        Dim Total_Bladder_Urine As Integer = 0
        Dim Total_Out_Total As Integer = 0
        Dim Total_InOutBalance As Integer = 0
        For iRowCount As Integer = 0 To rptr_InOutEntry.Items.Count - 1


            ' Each value goes through Val, so blank or non-numeric text counts as 0 and a leading
            ' number such as 30ml counts as 30. With the default empty ExcludeRowSlno, only an
            ' item whose own ItemSlno is empty would be skipped by the first test.
            If Not ExcludeRowSlno = CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_ItemSlno"), HtmlInputHidden).Value And Not CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_Cancel"), HtmlInputHidden).Value = "C" Then
                Total_In_By_Mouth += Val(CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_ByMouthItemVal"), HtmlInputHidden).Value)
                Total_In_IV += Val(CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_IVItemVal"), HtmlInputHidden).Value)
                Total_In_Total += Val(CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_TotalIn"), HtmlInputHidden).Value)


                Total_Bladder_Urine += Val(CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_BladderIrreg"), HtmlInputHidden).Value)
                Total_Out_Urine += Val(CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_UrineOutVal"), HtmlInputHidden).Value)
                Total_Out_Gi_Aspiration += Val(CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_GILossRyansTube"), HtmlInputHidden).Value)

                Total_Out_Gi_Other += Val(CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_GILossOtherValue"), HtmlInputHidden).Value)
                Total_Out_Drain += Val(CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_DrainOutVal"), HtmlInputHidden).Value)

                Total_Out_Total += Val(CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_TotalOut"), HtmlInputHidden).Value)
                Total_InOutBalance += Val(CType(rptr_InOutEntry.Items(iRowCount).FindControl("hdn_InOutBal"), HtmlInputHidden).Value)
            End If

        Next

        ' hdnThirdInTotal holds the sum of the row TotalIn values and hdnInTotal holds the bladder
        ' irrigation sum. Save reads these header inputs, not the grid rows, so this method must
        ' have run after the last grid change for a save to carry matching sums.
        With rptr_InOutEntry.Controls(0).Controls(0)
            CType(.FindControl("hdnFirstInTotal"), HtmlInputHidden).Value = Total_In_By_Mouth
            CType(.FindControl("hdnSecondInTotal"), HtmlInputHidden).Value = Total_In_IV
            CType(.FindControl("hdnThirdInTotal"), HtmlInputHidden).Value = Total_In_Total

            CType(.FindControl("hdnInTotal"), HtmlInputHidden).Value = Total_Bladder_Urine ' need only bladder urine
            CType(.FindControl("hdnFirstOutTotal"), HtmlInputHidden).Value = Total_Out_Urine
            CType(.FindControl("hdnHeadSecondOutValueRyans"), HtmlInputHidden).Value = Total_Out_Gi_Aspiration
            CType(.FindControl("hdnHeadSecondOutValueOther"), HtmlInputHidden).Value = Total_Out_Gi_Other
            CType(.FindControl("hdnThirdOutTotal"), HtmlInputHidden).Value = Total_Out_Drain
            CType(.FindControl("hdnOutTotal"), HtmlInputHidden).Value = Total_Out_Total

            CType(.FindControl("hdnBalanceTotal"), HtmlInputHidden).Value = Total_InOutBalance
        End With

        _genFun.RunScript(Me, "CalcInOut()", False)
    End Sub

    ''' <summary>
    ''' HTML-encodes any value for insertion into markup. Convert.ToString turns Nothing and DBNull
    ''' into an empty string, so null columns render as empty cells.
    ''' </summary>
    Private Function HtmlText(ByVal value As Object) As String
        Return HttpUtility.HtmlEncode(Convert.ToString(value))
    End Function

    ''' <summary>
    ''' Prepares user-typed text for the ShowError calls, which place it inside single-quoted script
    ''' literals. The text is HTML-encoded first and then escaped for JavaScript, so a quote or
    ''' backslash in it cannot end the literal early.
    ''' </summary>
    Private Function ScriptText(ByVal value As String) As String
        Return HttpUtility.JavaScriptStringEncode(HttpUtility.HtmlEncode(value))
    End Function

    ''' <summary>
    ''' Shows or hides the divMessage element by registering a script block. An empty message hides
    ''' it. Any other message is shown and, when bAutoHide is True, faded out after a 4000 ms delay.
    ''' The message is placed between single quotes unchanged, so callers must pass text that
    ''' contains no unescaped quote.
    ''' </summary>
    Private Sub ShowMessage(ByVal sMessage As String, Optional bAutoHide As Boolean = True)
        'scirpt block to add to current page
        Dim sScript As String
        If sMessage = "" Then
            sScript = "$('#divMessage').html('').hide();"
        Else
            sScript = "$('#divMessage').html('" + sMessage + "');" +
                "$('#divMessage').show();"
            If bAutoHide Then
                sScript = sScript + "$('#divMessage').delay(4000).fadeOut('slow');"
            End If
        End If
        ' The key joins the current time, to the second, with a random number. Two calls in one
        ' request therefore register two blocks rather than the second being dropped as a
        ' duplicate key.
        ScriptManager.RegisterClientScriptBlock(Me,
                           Me.GetType(),
                           Date.Now.ToString("yyyyMMddHHmmss") + CStr(Rnd(500)),
                           sScript,
                           True)
    End Sub
    Private Function Save() As IntakeOutputDto
        Dim objddto As IntakeOutputDto
        Dim objNS_BLL As IntakeOutputBLL
        Dim strDate As String, strTime As String
        Dim objItem As IntakeOuttakeItemsClass
        Dim rptItem As RepeaterItem
        Dim timeFormat_dtPickers As System.IFormatProvider
        Try
            objddto = New IntakeOutputDto
            objNS_BLL = New IntakeOutputBLL

            strDate = Nothing
            objddto.WEIGHT = Convert.ToDouble(txt_PatWeight.Value)
            ' SLNO is the serial kept in hdnDbserialNo, set by InitializeRepeater from the latest
            ' entry or by btSave_Click from the previous save's result. INDATE is the server time
            ' of the save, not the chart date typed in the header.
            objddto.SLNO = hdnDbserialNo.Value
            objddto.IPNO = Request.QueryString("IpNo").ToString().Trim()
            objddto.US_CODE = Session("UserCode").ToString().Trim()
            objddto.MultiHospitalCode = CStr(Session("HoCode"))
            objddto.INDATE = DateTime.Now
            With rptr_InOutEntry.Controls(0).Controls(0)
                strDate = CType(.FindControl("txtDate"), HtmlInputText).Value


                ' Each header total treats an empty input as 0. IIf evaluates both branches, which
                ' does no harm here because both only read the input. Non-numeric text makes CDbl
                ' throw, so the save returns Nothing.
                objddto.ORA_SUM = CDbl(IIf(CType(.FindControl("hdnFirstInTotal"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(.FindControl("hdnFirstInTotal"), HtmlInputHidden).Value))
                objddto.PAR_SUM = CDbl(IIf(CType(.FindControl("hdnSecondInTotal"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(.FindControl("hdnSecondInTotal"), HtmlInputHidden).Value))
                objddto.INTAKE_SUM = objddto.ORA_SUM + objddto.PAR_SUM


                objddto.ISN_BLADDER = CDbl(IIf(CType(.FindControl("hdnInTotal"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(.FindControl("hdnInTotal"), HtmlInputHidden).Value))


                objddto.URI_SUM = CDbl(IIf(CType(.FindControl("hdnFirstOutTotal"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(.FindControl("hdnFirstOutTotal"), HtmlInputHidden).Value))
                objddto.ISN_GILOSERYANTUBE = CDbl(IIf(CType(.FindControl("hdnHeadSecondOutValueRyans"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(.FindControl("hdnHeadSecondOutValueRyans"), HtmlInputHidden).Value))
                objddto.ISN_GILOSEOTHER = CDbl(IIf(CType(.FindControl("hdnHeadSecondOutValueOther"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(.FindControl("hdnHeadSecondOutValueOther"), HtmlInputHidden).Value))
                objddto.DRAIN_SUM = CDbl(IIf(CType(.FindControl("hdnThirdOutTotal"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(.FindControl("hdnThirdOutTotal"), HtmlInputHidden).Value))
                objddto.OUTPUT_SUM = objddto.URI_SUM + objddto.ISN_GILOSERYANTUBE + objddto.ISN_GILOSEOTHER + objddto.DRAIN_SUM

                ' Worked example: sheet sums of by mouth 700 and IV 800 give INTAKE_SUM 1500.
                ' Urine 1200, Ryle's tube 100, other 50 and drain 150 give OUTPUT_SUM 1500. With
                ' bladder 2000, BALANCE is 1500 + 2000 - 1500 = 2000.
                objddto.BALANCE = objddto.INTAKE_SUM + objddto.ISN_BLADDER - objddto.OUTPUT_SUM

            End With

            For iItemCount As Integer = 0 To rptr_InOutEntry.Items.Count - 1
                objItem = New IntakeOuttakeItemsClass
                rptItem = rptr_InOutEntry.Items(iItemCount)
                ' Cancelled rows never reach the DTO. Only the sheet-level SLNO is sent; a row's
                ' DbSlno and Saved flag are not copied into its item.
                If CType(rptItem.FindControl("hdn_Cancel"), HtmlInputHidden).Value <> "C" Then

                    ' INTIME joins the header date and the row time, for example a day-first date
                    ' followed by 10:15 PM, and parses the result with en-GB date rules. When no
                    ' date was read, the server's current day is used. A row time that does not
                    ' fit this pattern makes Convert.ToDateTime throw, ending the save with
                    ' Nothing.
                    If Not IsNothing(strDate) Then
                        strTime = strDate.Trim() + " " + CType(rptItem.FindControl("hdn_InOutTime"), HtmlInputHidden).Value.Trim
                    Else
                        strTime = Date.Now.ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture) + " " + CType(rptItem.FindControl("hdn_InOutTime"), HtmlInputHidden).Value.Trim
                    End If

                    timeFormat_dtPickers = System.Globalization.CultureInfo.CreateSpecificCulture("en-GB").DateTimeFormat


                    objItem.INTIME = Convert.ToDateTime(strTime, timeFormat_dtPickers)

                    objItem.ITEM_OR = CType(rptItem.FindControl("hdn_ByMouthItemCode"), HtmlInputHidden).Value
                    objItem.VALUE_ORA = CDbl(IIf(CType(rptItem.FindControl("hdn_ByMouthItemVal"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(rptItem.FindControl("hdn_ByMouthItemVal"), HtmlInputHidden).Value))

                    objItem.ITEM_PAR = CType(rptItem.FindControl("hdn_IVItemCode"), HtmlInputHidden).Value
                    objItem.VALUE_PAR = CDbl(IIf(CType(rptItem.FindControl("hdn_IVItemVal"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(rptItem.FindControl("hdn_IVItemVal"), HtmlInputHidden).Value))

                    objItem.ION_BLADDER = CDbl(IIf(CType(rptItem.FindControl("hdn_BladderIrreg"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(rptItem.FindControl("hdn_BladderIrreg"), HtmlInputHidden).Value))
                    ' OUT_URINE is passed as text, "0" when empty, while the other amounts are
                    ' converted to Double. Stool becomes an empty string when blank, and remarks
                    ' are copied unchanged.
                    objItem.OUT_URINE = CStr(IIf(CType(rptItem.FindControl("hdn_UrineOutVal"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(rptItem.FindControl("hdn_UrineOutVal"), HtmlInputHidden).Value))
                    objItem.ION_GILOSERYANTUBE = CDbl(IIf(CType(rptItem.FindControl("hdn_GILossRyansTube"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(rptItem.FindControl("hdn_GILossRyansTube"), HtmlInputHidden).Value))
                    objItem.IOC_GILOSEOTHERITCODE = CType(rptItem.FindControl("hdn_GILossOtherItemCode"), HtmlInputHidden).Value
                    objItem.ION_GILOSEOTHER = CDbl(IIf(CType(rptItem.FindControl("hdn_GILossOtherValue"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(rptItem.FindControl("hdn_GILossOtherValue"), HtmlInputHidden).Value))
                    objItem.IOC_GILOSESTOOL = CStr(IIf(CType(rptItem.FindControl("hdn_GILossStool"), HtmlInputHidden).Value.Trim.Length = 0, "", CType(rptItem.FindControl("hdn_GILossStool"), HtmlInputHidden).Value))
                    objItem.ION_DRAIN = CDbl(IIf(CType(rptItem.FindControl("hdn_DrainOutVal"), HtmlInputHidden).Value.Trim.Length = 0, 0, CType(rptItem.FindControl("hdn_DrainOutVal"), HtmlInputHidden).Value))
                    objItem.IOC_REMARKS = CType(rptItem.FindControl("hdn_InOutRemarks"), HtmlInputHidden).Value

                    objddto.InOutItem.Add(objItem)
                End If
            Next
            ' The DTO that SaveNewInoutEntry returns is handed back as is; btSave_Click takes its
            ' SLNO for the next save.
            Return objNS_BLL.SaveNewInoutEntry(objddto)
        Catch ex As Exception
            ' Errors are logged with the method name and URL and turned into Nothing, which is the
            ' caller's only sign that the save failed.
            _genFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl(), ex, "", "")
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds the saved history as an HTML table in ListHistory. It writes a three-row header
    ''' using the master category captions, then each saved sheet's detail rows followed by a
    ''' highlighted total row, then a grand-total row. It runs on every request from Page_Load and
    ''' again after a successful save, because Page_Load runs before the click handler and would
    ''' otherwise show the history without the new sheet.
    ''' </summary>
    Private Sub ShowPatientInOutSummary()
        Dim inTakeOutputMasters As DataTable
        Dim previousEntries As DataTable
        Dim sSumEntries As DataTable
        Dim objNs_Bll As IntakeOutputBLL

        Dim sSummary As New System.Text.StringBuilder
        Dim iIn_By_Mouth As Integer = 0
        Dim iIn_IV As Integer = 0
        Dim iIn_Bladder As Integer = 0
        Dim iOut_Urine As Integer = 0
        Dim iOut_GI_Aspiration As Integer = 0
        Dim iOut_GI_Other As Integer = 0
        Dim iOut_Drain As Integer = 0
        Dim sum_In_Total As Integer = 0
        Dim sum_Out_Stotal As Integer = 0


        Dim sum_In_Bladder As Integer = 0

        objNs_Bll = New IntakeOutputBLL
        ' Request("Ipno") searches the query string, form, cookies and server variables with a
        ' case-insensitive key, so it finds the IpNo query value. The entry query passes an empty
        ' user code and False, unlike InitializeRepeater. Its rows are grouped below by SLNO
        ' against the rows of GetSumDataForIntakeOutput.
        inTakeOutputMasters = objNs_Bll.GetInTakeOutputMaster("")
        previousEntries = objNs_Bll.GetPreviousEntryForPatient(Request("Ipno"), "", "", False)
        sSumEntries = objNs_Bll.GetSumDataForIntakeOutput(Request("Ipno"))

        ' Without a master row nothing is built, and ListHistory is set to an empty string.
        If inTakeOutputMasters.Rows.Count > 0 Then
            ' The header spans fifteen columns. The top row has one blank cell, INTAKE over six
            ' columns, OUTPUT over seven, and a remarks cell spanning all three rows. The body
            ' cells follow in this order: date and time, by-mouth item and amount, IV item and
            ' amount, their sum, bladder irrigation, urine, Ryle's tube, other item and amount,
            ' stool, drainage, output sum and remarks.
            sSummary.AppendLine("<table class='CommonTable' style='width:100%'>")
            sSummary.AppendLine("                  <thead>")
            sSummary.AppendLine("                  <tr>")
            sSummary.AppendLine("<th>")
            sSummary.AppendLine("&nbsp;</th>")
            sSummary.AppendLine("<th colspan='6'>")
            sSummary.AppendLine("INTAKE</th>")
            sSummary.AppendLine("<th colspan='7'>")
            sSummary.AppendLine("OUTPUT</th>")
            sSummary.AppendLine("<th rowspan='3'>")
            sSummary.AppendLine("Observation <br/> and <br/>Remarks</th>")
            sSummary.AppendLine("</tr>")
            sSummary.AppendLine("<tr>")
            sSummary.AppendLine("<th rowspan='2'>")
            sSummary.AppendLine("Date <br/>&</br/>Time </th>")
            sSummary.AppendLine("<th colspan='2'>")
            sSummary.AppendLine("" & HtmlText(inTakeOutputMasters.Rows(0).Item("FirstInCateg")) & "(ml)</th>")
            sSummary.AppendLine("<th colspan='2'>")
            sSummary.AppendLine("" & HtmlText(inTakeOutputMasters.Rows(0).Item("SecondInCateg")) & "(ml)</th>")
            sSummary.AppendLine("<th rowspan='2'>")
            sSummary.AppendLine("" & HtmlText(inTakeOutputMasters.Rows(0).Item("ThirdInCateg")) & "(ml)</th>")


            sSummary.AppendLine("<th rowspan='2'>")
            sSummary.AppendLine("Bladder Irrgn(ml)</th>")
            sSummary.AppendLine("<th rowspan='2'>")
            sSummary.AppendLine("" & HtmlText(inTakeOutputMasters.Rows(0).Item("FirstOutCateg")) & "(ml)</th>")
            sSummary.AppendLine("</th>")
            sSummary.AppendLine("<th colspan='4'>")
            sSummary.AppendLine("" & HtmlText(inTakeOutputMasters.Rows(0).Item("SecondOutCateg")) & "</th>")
            sSummary.AppendLine("<th rowspan='2'>")
            sSummary.AppendLine("" & HtmlText(inTakeOutputMasters.Rows(0).Item("ThirdOutCateg")) & "(ml)</th>")
            sSummary.AppendLine("<th rowspan='2'>Total</th>")
            sSummary.AppendLine("</tr>")
            sSummary.AppendLine("<tr>")
            sSummary.AppendLine("<th>")
            sSummary.AppendLine("Item</th>")
            sSummary.AppendLine("<th>")
            sSummary.AppendLine("ml</th>")
            sSummary.AppendLine("<th>")
            sSummary.AppendLine("Item</th>")
            sSummary.AppendLine("<th>")
            sSummary.AppendLine("ml</th>")
            sSummary.AppendLine("<th>")
            sSummary.AppendLine("Ryle&#39;s Tube <br /> Aspiration(ml)</th>")
            sSummary.AppendLine("<th>")
            sSummary.AppendLine("                          Other Item</th>")
            sSummary.AppendLine("                      <th>")
            sSummary.AppendLine(" ml</th>")
            sSummary.AppendLine("<th>")
            sSummary.AppendLine("Stool</th>")
            sSummary.AppendLine("</tr>")
            sSummary.AppendLine("</thead>")
            sSummary.AppendLine("<tbody>")
            Dim strUserName As String
            ' Each summary row stands for one saved sheet. Its detail rows are the previous
            ' entries with the same SLNO, found with DataTable.Select on the quoted SLNO value,
            ' and strUserName is reset for each sheet.
            For Each dr In sSumEntries.Rows
                strUserName = ""


                Dim drPrevious() As DataRow
                drPrevious = previousEntries.Select("SLNO='" & CType(dr, DataRow)("SLNO") & "'")
                For Each row In drPrevious
                    ' The per-row amounts are reset for each detail row and feed only that row's
                    ' in and out sums. A null amount counts as 0, while its cell shows the raw
                    ' column value, which renders empty.
                    iIn_By_Mouth = 0
                    iIn_IV = 0
                    iIn_Bladder = 0
                    iOut_Urine = 0
                    iOut_GI_Aspiration = 0
                    iOut_GI_Other = 0
                    iOut_Drain = 0
                    sSummary.AppendLine("<tr>")
                    sSummary.AppendLine("<td>" & HtmlText(row("INDATETIME")) & "</td>")
                    sSummary.AppendLine("<td>" & HtmlText(row("BymItem")) & "</td>")
                    sSummary.AppendLine("<td style='text-align:right'>" & row("VALUE_ORA") & "</td>")
                    If Not IsDBNull(row("VALUE_ORA")) Then iIn_By_Mouth = Val(row("VALUE_ORA")) Else iIn_By_Mouth = 0

                    sSummary.AppendLine("<td>" & HtmlText(row("IVIItem")) & "</td>")
                    sSummary.AppendLine("<td style='text-align:right'>" & row("VALUE_PAR") & "</td>")
                    If Not IsDBNull(row("VALUE_PAR")) Then iIn_IV = Val(row("VALUE_PAR")) Else iIn_IV = 0

                    ' The + binds tighter than &, so the two numbers are added before being joined
                    ' to the markup. By mouth 200 and IV 500 show 700. Bladder irrigation gets its
                    ' own cell and is not added here, matching TotalIn in the entry grid.
                    sSummary.AppendLine("<td style='text-align:right'>" & iIn_By_Mouth + iIn_IV & "</td>")


                    sSummary.AppendLine("<td style='text-align:right'>" & row("ION_BLADDER") & "</td>")
                    If Not IsDBNull(row("ION_BLADDER")) Then iIn_Bladder = Val(row("ION_BLADDER")) Else iIn_Bladder = 0

                    sSummary.AppendLine("<td style='text-align:right'>" & row("OUT_URINE") & "</td>")
                    If Not IsDBNull(row("OUT_URINE")) Then iOut_Urine = Val(row("OUT_URINE")) Else iOut_Urine = 0

                    sSummary.AppendLine("<td style='text-align:right'>" & row("ION_GILOSERYANTUBE") & "</td>")
                    If Not IsDBNull(row("ION_GILOSERYANTUBE")) Then iOut_GI_Aspiration = Val(row("ION_GILOSERYANTUBE")) Else iOut_GI_Aspiration = 0

                    sSummary.AppendLine("<td>" & HtmlText(row("GILOtherItem")) & "</td>")
                    sSummary.AppendLine("<td style='text-align:right'>" & row("ION_GILOSEOTHER") & "</td>")
                    If Not IsDBNull(row("ION_GILOSEOTHER")) Then iOut_GI_Other = Val(row("ION_GILOSEOTHER")) Else iOut_GI_Other = 0

                    sSummary.AppendLine("<td style='width: 70px'><span style='white-space: pre-wrap; word-break: break-word;'>" & HtmlText(row("IOC_GILOSESTOOL")) & "</span></td>")

                    sSummary.AppendLine("<td style='text-align:right'>" & row("ION_DRAIN") & "</td>")
                    If Not IsDBNull(row("ION_DRAIN")) Then iOut_Drain = Val(row("ION_DRAIN")) Else iOut_Drain = 0

                    ' The output sum is urine, Ryle's tube, other and drainage; stool is text and
                    ' is not counted.
                    sSummary.AppendLine("<td style='text-align:right'>" & iOut_Urine + iOut_GI_Aspiration + iOut_GI_Other + iOut_Drain & "</td>")
                    sSummary.AppendLine("<td style='width: 70px'><span style='white-space: pre-wrap; word-break: break-word;'>" & HtmlText(row("IOC_REMARKS")) & "</span></td>")

                    sSummary.AppendLine("</tr>")
                    ' After the loop the name from the sheet's last detail row remains and is
                    ' shown as the user in the total row. A sheet with no matching rows shows an
                    ' empty user.
                    strUserName = CStr(row("USC_NAME"))
                Next

                ' The total row shows the sums stored with the sheet rather than adding up the
                ' detail rows printed above it.
                sSummary.AppendLine("<tr style='background-color: rgba(237, 107, 69, 0.85);height: 30px;font-weight: 900;'>")
                sSummary.AppendLine("<td>Total</td>")
                sSummary.AppendLine("<td></td>")
                sSummary.AppendLine("<td style='text-align:right'>" & CType(dr, DataRow)("ORA_SUM") & "</td>")
                sSummary.AppendLine("<td></td>")
                sSummary.AppendLine("<td style='text-align:right'>" & CType(dr, DataRow)("PAR_SUM") & "</td>")
                sSummary.AppendLine("<td style='text-align:right'>" & CType(dr, DataRow)("INTAKE_SUM") & "</td>")

                sSummary.AppendLine("<td style='text-align:right'>" & CType(dr, DataRow)("ISN_BLADDER") & "</td>")

                sSummary.AppendLine("<td style='text-align:right'>" & CType(dr, DataRow)("URI_SUM") & "</td>")

                sSummary.AppendLine("<td style='text-align:right'>" & CType(dr, DataRow)("ISN_GILOSERYANTUBE") & "</td>")
                sSummary.AppendLine("<td></td>")
                sSummary.AppendLine("<td style='text-align:right'>" & CType(dr, DataRow)("ISN_GILOSEOTHER") & "</td>")

                sSummary.AppendLine("<td></td>")
                sSummary.AppendLine("<td style='text-align:right'>" & CType(dr, DataRow)("DRAIN_SUM") & "</td>")

                sSummary.AppendLine("<td style='text-align:right'>" & CType(dr, DataRow)("OUTPUT_SUM") & "</td>")

                sSummary.AppendLine("<td style='width: 70px'><span style='white-space: pre-wrap; word-break: break-word;'>User: " & HtmlText(strUserName) & "</span></td>")

                sSummary.AppendLine("</tr>")

                ' For the grand totals, intake adds the bladder sums to the stored intake sums,
                ' and output adds the stored output sums. Example: sheets with intake 700 and 300,
                ' bladder 1000 and 0, and output 1050 and 400 give Total Patient Intake 2000 and
                ' Total Patient Output 1450.
                If Not IsDBNull(CType(dr, DataRow)("ISN_BLADDER")) Then sum_In_Bladder += Val(CType(dr, DataRow)("ISN_BLADDER"))

                If Not IsDBNull(CType(dr, DataRow)("INTAKE_SUM")) Then sum_In_Total += Val(CType(dr, DataRow)("INTAKE_SUM"))

                If Not IsDBNull(CType(dr, DataRow)("OUTPUT_SUM")) Then sum_Out_Stotal += Val(CType(dr, DataRow)("OUTPUT_SUM"))

            Next

            sSummary.AppendLine("<tr style='background-color:rgba(237, 107, 69, 0.85);height: 30px;font-weight: 900;'>")
            sSummary.AppendLine("<td></td>")
            sSummary.AppendLine("<td colspan='6'>Total Patient Intake:" & CStr(sum_In_Total + sum_In_Bladder) & " </td>")
            sSummary.AppendLine("<td colspan='7'>Total Patient Output:" & CStr(sum_Out_Stotal) & "</td>")

            sSummary.AppendLine("<td></td>")
            sSummary.AppendLine("</tr>")
            sSummary.AppendLine("</tbody>")
            sSummary.AppendLine("</table>")

        End If
        ' The built string replaces ListHistory's content, so each call shows the whole history
        ' afresh.
        ListHistory.InnerHtml = sSummary.ToString()

    End Sub

    ''' <summary>
    ''' Checks, in order, that the weight is present, that Val of it is above zero, and that the
    ''' grid has at least one item. It shows a ShowError script and stops at the first failure. Val
    ''' makes text such as abc count as 0, so it fails the second test. Items.Count includes rows
    ''' hidden as cancelled, so a grid whose rows are all cancelled passes.
    ''' </summary>
    Private Function ValidatePage() As Boolean
        Dim success = True
        If String.IsNullOrEmpty(txt_PatWeight.Value) Then
            _genFun.RunScript(Me, "ShowError('Error','Weight field cannot be empty')", False)
            txt_PatWeight.Focus()
            success = False
            Return success
        ElseIf Val(txt_PatWeight.Value) <= 0 Then
            _genFun.RunScript(Me, "ShowError('Error','Weight field cannot be zero or less than zero')", False)
            txt_PatWeight.Focus()
            success = False
            Return success
        ElseIf rptr_InOutEntry.Items.Count <= 0 Then
            _genFun.RunScript(Me, "ShowError('Error','There are no Entries to save')", False)
            success = False
            Return success
        End If
        Return success

    End Function

#End Region


    ''' <summary>
    ''' Checks the session on every request. It fills the banner and the first grid only on the
    ''' first request, and rebuilds the history on every request. Later requests keep the grid
    ''' through the repeater's view state and the hidden inputs inside its items.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        _genFun.CheckSession() ''---HOSPITAL CODE  CHECKING
        If Not IsPostBack = True Then


            LoadInPatientInfo()
            InitializeRepeater()

        End If
        InitializeHistoryRepeater()
        ShowPatientInOutSummary()

    End Sub

    ''' <summary>
    ''' Handles the four grid commands. AddRow validates the footer inputs, rebuilds a DataTable
    ''' from every item's hidden inputs, updates or appends the footer row, and rebinds. EditRow
    ''' copies one item into the footer, CancelRow flags an item C and rebinds, and ClearRow empties
    ''' the footer. Each branch that completes ends by recomputing the header totals.
    ''' </summary>
    Protected Sub rptr_InOutEntry_ItemCommand(source As Object, e As RepeaterCommandEventArgs) Handles rptr_InOutEntry.ItemCommand
        Dim dtRepeaterHeader = New DataTable
        Dim objNs_Bll As IntakeOutputBLL
        Dim dt As DataTable
        Dim drNew As DataRow


        Dim ControlSlno As Integer = 0
        Dim GiveEntryflag As Boolean = False

        objNs_Bll = New IntakeOutputBLL

        'Define columns for header df data
        dtRepeaterHeader.Columns.Add("ItemSlno")
        dtRepeaterHeader.Columns.Add("DbSlno")
        dtRepeaterHeader.Columns.Add("Saved")
        dtRepeaterHeader.Columns.Add("Cancel")
        dtRepeaterHeader.Columns.Add("InOutTime")
        dtRepeaterHeader.Columns.Add("ByMouthItemName")
        dtRepeaterHeader.Columns.Add("ByMouthItemCode")
        dtRepeaterHeader.Columns.Add("ByMouthItemVal")
        dtRepeaterHeader.Columns.Add("IVItemName")
        dtRepeaterHeader.Columns.Add("IVItemCode")
        dtRepeaterHeader.Columns.Add("IVItemVal")
        dtRepeaterHeader.Columns.Add("TotalIn")
        dtRepeaterHeader.Columns.Add("BladderIrreg")
        dtRepeaterHeader.Columns.Add("UrineOutVal")
        dtRepeaterHeader.Columns.Add("GILossRyansTube")
        dtRepeaterHeader.Columns.Add("GILossOtherItemName")
        dtRepeaterHeader.Columns.Add("GILossOtherItemCode")
        dtRepeaterHeader.Columns.Add("GILossOtherValue")
        dtRepeaterHeader.Columns.Add("GILossStool")
        dtRepeaterHeader.Columns.Add("DrainOutVal")
        dtRepeaterHeader.Columns.Add("TotalOut")
        dtRepeaterHeader.Columns.Add("InOutBal")
        dtRepeaterHeader.Columns.Add("InOutRemarks")

        'Fill df data with latest values
        dt = objNs_Bll.GetPreviousEntryForPatient(Request("IpNo"), "", "", False)

        ' dt holds previous entries for all users (empty user code, False). It is used only by the
        ' AddRow check for another user's entry at the same time.
        Select Case e.CommandName
            Case "AddRow"
                GiveEntryflag = False
                ' The footer is the last control of the repeater, and every footer lookup below
                ' goes through that position. Each validation failure shows a warning, sometimes
                ' focuses a field, registers ResetRepeater, and leaves the handler without
                ' changing the grid.
                With rptr_InOutEntry.Controls(rptr_InOutEntry.Controls.Count - 1).Controls(0)


                    '*****VALIDATION*******************
                    If CType(.FindControl("txtFooterTime"), HtmlInputText).Value.Length = 0 Then
                        _genFun.RunScript(Me, "ShowError('Warning','Time Not selected');", False)
                        CType(.FindControl("txtFooterTime"), HtmlInputText).Focus()
                        _genFun.RunScript(Me, "ResetRepeater()", False)
                        Exit Sub
                    End If
                    Dim EntryTime As DateTime

                    Dim strEntry As String = CType(.FindControl("txtFooterTime"), HtmlInputText).Value

                    Try

                        ' The time must match hh:mm tt exactly in the invariant culture, so 02:30
                        ' PM parses but 2:30 PM or 14:30 does not. The text carries no date, so
                        ' the parsed value falls on the current day. The future-time test and the
                        ' duplicate lookup below rely on that.
                        EntryTime = DateTime.ParseExact(strEntry, "hh:mm tt", System.Globalization.CultureInfo.InvariantCulture)
                    Catch ex As Exception
                        _genFun.RunScript(Me, "ShowError('Warning','Time Format Mismatch');", False)
                        CType(.FindControl("txtFooterTime"), HtmlInputText).Focus()
                        _genFun.RunScript(Me, "ResetRepeater()", False)
                        Exit Sub
                    End Try

                    ' Rejects a time later than the server clock today, for example 11:00 PM
                    ' entered at 10:15 PM.
                    If DateTime.Now < EntryTime Then
                        _genFun.RunScript(Me, "ShowError('Warning','Cannot Add future entry');", False)
                        CType(.FindControl("txtFooterTime"), HtmlInputText).Focus()
                        _genFun.RunScript(Me, "ResetRepeater()", False)
                        Exit Sub
                    End If

                    Dim drPrevious() As DataRow

                    ' Looks for an entry by another user at the same time today. INDATETIME is
                    ' compared as text in day-first form with seconds and AM/PM, such as the date
                    ' followed by 02:30:00 PM. Entries by the signed-in user at that time are not
                    ' blocked here.
                    drPrevious = dt.Select("INDATETIME='" + EntryTime.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) + "' AND US_CODE <> '" & CStr(Session("UserCode")) & "'  ")

                    If drPrevious.Count <> 0 Then
                        _genFun.RunScript(Me, "ShowError('Warning','An Earlier Entry for " + EntryTime.ToString("dd/MM/yyyy hh:mm tt", System.Globalization.CultureInfo.InvariantCulture) + " Already exist');", False)
                        CType(.FindControl("txtFooterTime"), HtmlInputText).Focus()
                        _genFun.RunScript(Me, "ResetRepeater()", False)
                        Exit Sub
                    End If

                    ' *******CHECK FOR STRAY TEXT/VALUE BEFORE SUBHEAD ITEM SELECTION IN HIDDEN***************
                    If Not CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Value = "" And CType(.FindControl("hdnFooterFirstIn"), HtmlInputHidden).Value = "" Then
                        ' Item text typed without a picker choice leaves the code input empty. The
                        ' text is then cleared, and the row is checked as if no item had been
                        ' entered.
                        CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Value = ""
                    End If

                    ' An item and its amount must come together. An item with no amount or with a
                    ' negative amount is refused, and an amount with no item is refused. Val reads
                    ' non-numeric text as 0, which counts as not negative.
                    If CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Value <> "" Then
                        If CType(.FindControl("txtFooterFirstInValue"), HtmlInputText).Value = "" Then
                            _genFun.RunScript(Me, "ShowError('Warning','Enter value for By Mouth, " & ScriptText(CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Value) & "');", False)
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            Exit Sub
                        Else
                            If Val(CType(.FindControl("txtFooterFirstInValue"), HtmlInputText).Value) < 0 Then
                                _genFun.RunScript(Me, "ShowError('Warning','By Mouth Value cannot be Less than 0');", False)
                                _genFun.RunScript(Me, "ResetRepeater()", False)
                                Exit Sub

                            End If
                        End If
                    Else
                        CType(.FindControl("hdnFooterFirstIn"), HtmlInputHidden).Value = ""
                        If CType(.FindControl("txtFooterFirstInValue"), HtmlInputText).Value <> "" Then
                            _genFun.RunScript(Me, "ShowError('Warning','Enter By Mouth');", False)
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Focus()
                            Exit Sub
                        Else
                            CType(.FindControl("txtFooterFirstInValue"), HtmlInputText).Value = ""
                        End If
                    End If
                    If CType(.FindControl("txtFooterFirstInValue"), HtmlInputText).Value <> "" And CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Value = "" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Enter Valid By Mouth Item');", False)
                        _genFun.RunScript(Me, "ResetRepeater()", False)
                        CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Focus()
                        Exit Sub
                    End If


                    ' ********CHECK END FOR FIRST IN ITEM*************
                    ' ********CHECK FOR STRAY TEXT/VALUE BEFORE SUBHEAD ITEM SELECTION IN HIDDEN***************
                    If Not CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Value = "" And CType(.FindControl("hdnFooterSecondIn"), HtmlInputHidden).Value = "" Then
                        CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Value = ""
                    End If


                    ' Same pairing rules as the by-mouth pair, applied to the IV item and its
                    ' amount.
                    If CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Value <> "" Then
                        If CType(.FindControl("txtFooterSecondInValue"), HtmlInputText).Value = "" Then
                            _genFun.RunScript(Me, "ShowError('Warning','Enter value for IV Infusion, " & ScriptText(CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Value) & "');", False)
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Focus()
                            Exit Sub
                        Else
                            If Val(CType(.FindControl("txtFooterSecondInValue"), HtmlInputText).Value) < 0 Then
                                _genFun.RunScript(Me, "ShowError('Warning','IV Infusion Value cannot be Less than 0');", False)
                                _genFun.RunScript(Me, "ResetRepeater()", False)
                                CType(.FindControl("txtFooterSecondInValue"), HtmlInputText).Focus()
                                Exit Sub

                            End If
                        End If
                    Else
                        CType(.FindControl("hdnFooterSecondIn"), HtmlInputHidden).Value = ""
                        If CType(.FindControl("txtFooterSecondInValue"), HtmlInputText).Value <> "" Then
                            _genFun.RunScript(Me, "ShowError('Warning','Enter IV Infusion');", False)
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Focus()
                            Exit Sub
                        Else
                            CType(.FindControl("txtFooterSecondInValue"), HtmlInputText).Value = ""
                        End If
                    End If
                    If CType(.FindControl("txtFooterSecondInValue"), HtmlInputText).Value <> "" And CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Value = "" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Enter Valid IV Infusion Item');", False)
                        _genFun.RunScript(Me, "ResetRepeater()", False)
                        CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Focus()
                        Exit Sub
                    End If


                    ' ********CHECK END FOR SECOND IN ITEM*************
                    ' ********CHECK FOR STRAY TEXT/VALUE BEFORE SUBHEAD ITEM SELECTION IN HIDDEN***************
                    If Not CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Value = "" And CType(.FindControl("hdnFooterFourthOut"), HtmlInputHidden).Value = "" Then
                        CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Value = ""
                    End If

                    ' Same pairing rules for the GI loss other item, whose amount is held in
                    ' txtFooterSecondOutValueOther.
                    If CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Value <> "" Then
                        If CType(.FindControl("txtFooterSecondOutValueOther"), HtmlInputText).Value = "" Then
                            _genFun.RunScript(Me, "ShowError('Warning','Enter value for GI loss Other, " & ScriptText(CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Value) & "');", False)
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            Exit Sub
                        Else
                            If Val(CType(.FindControl("txtFooterSecondOutValueOther"), HtmlInputText).Value) < 0 Then
                                _genFun.RunScript(Me, "ShowError('Warning','GI loss Other Value cannot be Less than 0');", False)
                                _genFun.RunScript(Me, "ResetRepeater()", False)
                                CType(.FindControl("txtFooterSecondOutValueOther"), HtmlInputText).Focus()
                                Exit Sub
                            End If
                        End If
                    Else
                        CType(.FindControl("hdnFooterFourthOut"), HtmlInputHidden).Value = ""
                        If CType(.FindControl("txtFooterSecondOutValueOther"), HtmlInputText).Value <> "" Then
                            _genFun.RunScript(Me, "ShowError('Warning','Enter GI loss Other');", False)
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Focus()
                            Exit Sub
                        Else
                            CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Value = ""
                        End If
                    End If
                    If CType(.FindControl("txtFooterSecondOutValueOther"), HtmlInputText).Value <> "" And CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Value = "" Then
                        _genFun.RunScript(Me, "ShowError('Warning','Enter Valid GI Loss Ohter Item');", False)
                        _genFun.RunScript(Me, "ResetRepeater()", False)
                        CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Focus()
                        Exit Sub
                    End If


                    ' ********CHECK END FOR FOURTH OUT ITEM*************

                    If CType(.FindControl("txtFooterBladderIrrsTotalValue"), HtmlInputText).Value <> "" Then
                        ' Amounts that have no item only need to be non-negative when filled:
                        ' bladder irrigation, urine, Ryle's tube aspiration and drainage.
                        If Val(CType(.FindControl("txtFooterBladderIrrsTotalValue"), HtmlInputText).Value) < 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','BladderIrrs Value cannot be Less than 0');", False)
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            Exit Sub
                        End If
                    End If
                    If CType(.FindControl("txtFooterFirstOutValue"), HtmlInputText).Value <> "" Then
                        If Val(CType(.FindControl("txtFooterFirstOutValue"), HtmlInputText).Value) < 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','Urine Value cannot be Less than 0');", False)
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            Exit Sub
                        End If
                    End If
                    If CType(.FindControl("txtFooterSecondOutValueRyans"), HtmlInputText).Value <> "" Then
                        If Val(CType(.FindControl("txtFooterSecondOutValueRyans"), HtmlInputText).Value) < 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','Ryans Tube Aspiration  Value cannot be Less than 0');", False)
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            Exit Sub

                        End If
                    End If

                    If CType(.FindControl("txtFooterThirdOutValue"), HtmlInputText).Value <> "" Then
                        If Val(CType(.FindControl("txtFooterThirdOutValue"), HtmlInputText).Value) < 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','Drainage  Value cannot be Less than 0');", False)
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            Exit Sub

                        End If
                    End If

                End With
                With rptr_InOutEntry.Controls(rptr_InOutEntry.Controls.Count - 1).Controls(0)

                    ' At least one of nine footer fields must be filled: the by-mouth, IV, urine,
                    ' bladder, Ryle's tube, other and drainage amounts, the stool text, or the
                    ' remarks. An item name alone does not count.
                    If Not CType(.FindControl("txtFooterFirstInValue"), HtmlInputText).Value = "" Then
                        GiveEntryflag = True
                    End If
                    If Not CType(.FindControl("txtFooterSecondInValue"), HtmlInputText).Value = "" Then
                        GiveEntryflag = True
                    End If
                    If Not CType(.FindControl("txtFooterFirstOutValue"), HtmlInputText).Value = "" Then
                        GiveEntryflag = True
                    End If
                    If Not CType(.FindControl("txtFooterBladderIrrsTotalValue"), HtmlInputText).Value = "" Then
                        GiveEntryflag = True
                    End If

                    If Not CType(.FindControl("txtFooterSecondOutValueRyans"), HtmlInputText).Value = "" Then
                        GiveEntryflag = True
                    End If

                    If Not CType(.FindControl("txtFooterSecondOutValueOther"), HtmlInputText).Value = "" Then
                        GiveEntryflag = True
                    End If
                    If Not CType(.FindControl("txtFooterSecondOutValueStool"), HtmlTextArea).Value = "" Then
                        GiveEntryflag = True
                    End If

                    If Not CType(.FindControl("txtFooterThirdOutValue"), HtmlInputText).Value = "" Then
                        GiveEntryflag = True
                    End If

                    If Not CType(.FindControl("txtObserAndRemark"), HtmlTextArea).Value = "" Then
                        GiveEntryflag = True
                    End If

                    If Not GiveEntryflag Then
                        _genFun.RunScript(Me, "ShowError('Warning','Please Enter Item');", False)
                        CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Focus()
                        _genFun.RunScript(Me, "ResetRepeater()", False)
                        Exit Sub
                    End If
                End With
                With rptr_InOutEntry
                    ' *******Exploit the code for row count***********
                    dtRepeaterHeader.Clear()
                    ' Rebuilds the table from the current items' hidden inputs, cancelled rows
                    ' included, because the repeater holds no data source on a postback.
                    ' ControlSlno ends as the ItemSlno of the last item, which is not necessarily
                    ' the largest one.
                    For iHeaderLoopCount As Integer = 0 To rptr_InOutEntry.Items.Count - 1

                        drNew = dtRepeaterHeader.NewRow()
                        drNew("ItemSlno") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_ItemSlno"), HtmlInputHidden).Value)
                        drNew("DbSlno") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_DbSlno"), HtmlInputHidden).Value)
                        drNew("Saved") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_Save"), HtmlInputHidden).Value)
                        drNew("Cancel") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_Cancel"), HtmlInputHidden).Value)
                        drNew("InOutTime") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_InOutTime"), HtmlInputHidden).Value)

                        drNew("ByMouthItemName") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_ByMouthItemName"), HtmlInputHidden).Value)
                        drNew("ByMouthItemCode") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_ByMouthItemCode"), HtmlInputHidden).Value)
                        drNew("ByMouthItemVal") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_ByMouthItemVal"), HtmlInputHidden).Value)

                        drNew("IVItemName") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_IVItemName"), HtmlInputHidden).Value)
                        drNew("IVItemCode") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_IVItemCode"), HtmlInputHidden).Value)
                        drNew("IVItemVal") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_IVItemVal"), HtmlInputHidden).Value)
                        drNew("TotalIn") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_TotalIn"), HtmlInputHidden).Value)
                        drNew("BladderIrreg") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_BladderIrreg"), HtmlInputHidden).Value)
                        drNew("UrineOutVal") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_UrineOutVal"), HtmlInputHidden).Value)
                        drNew("GILossRyansTube") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_GILossRyansTube"), HtmlInputHidden).Value)

                        drNew("GILossOtherItemName") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_GILossOtherItemName"), HtmlInputHidden).Value)
                        drNew("GILossOtherItemCode") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_GILossOtherItemCode"), HtmlInputHidden).Value)
                        drNew("GILossOtherValue") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_GILossOtherValue"), HtmlInputHidden).Value)
                        drNew("GILossStool") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_GILossStool"), HtmlInputHidden).Value)
                        drNew("DrainOutVal") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_DrainOutVal"), HtmlInputHidden).Value)

                        drNew("TotalOut") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_TotalOut"), HtmlInputHidden).Value)
                        drNew("InOutBal") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_InOutBal"), HtmlInputHidden).Value)
                        drNew("InOutRemarks") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_InOutRemarks"), HtmlInputHidden).Value)

                        'starage variable for itemslno
                        ControlSlno = CInt(Val(CType(.Items(iHeaderLoopCount).FindControl("hdn_ItemSlno"), HtmlInputHidden).Value))
                        dtRepeaterHeader.Rows.Add(drNew)
                    Next
                End With
                Dim drNewCtrls As DataRow
                With rptr_InOutEntry.Controls(rptr_InOutEntry.Controls.Count - 1).Controls(0)
                    ' When the footer carries the ItemSlno of an existing row, as set by EditRow,
                    ' that row is updated in place; otherwise a new row is made.
                    If dtRepeaterHeader.Select("ItemSlno='" & CType(.FindControl("hdnFooterItemSlno"), HtmlInputHidden).Value & "'").Count <> 0 Then
                        drNewCtrls = dtRepeaterHeader.Select("ItemSlno='" & CType(.FindControl("hdnFooterItemSlno"), HtmlInputHidden).Value & "'").FirstOrDefault
                    Else
                        drNewCtrls = dtRepeaterHeader.NewRow()
                        ' A new row's ItemSlno is two above the last item's: a last ItemSlno of 3
                        ' gives 5, and an empty grid gives 2.
                        ControlSlno += 1
                        drNewCtrls("ItemSlno") = ControlSlno + 1

                        ' A new row may not reuse the time text of any row already in the table,
                        ' cancelled rows included, so 02:30 PM can be entered once per grid.
                        If dtRepeaterHeader.Select("InOutTime='" & CType(.FindControl("txtFooterTime"), HtmlInputText).Value & "'").Count > 0 Then
                            _genFun.RunScript(Me, "ShowError('Warning','Entry for " + ScriptText(CType(.FindControl("txtFooterTime"), HtmlInputText).Value) + " already set');", False)
                            CType(.FindControl("txtFooterTime"), HtmlInputText).Focus()
                            _genFun.RunScript(Me, "ResetRepeater()", False)
                            Exit Sub
                        End If

                    End If
                    ' DbSlno, Saved and Cancel come from footer hidden inputs, which EditRow fills
                    ' from the row being edited. TotalIn, TotalOut and InOutBal are taken as
                    ' posted from the footer total inputs and are not recomputed on the server.
                    drNewCtrls("DbSlno") = CType(.FindControl("hdnFooterDbSlno"), HtmlInputHidden).Value
                    drNewCtrls("Saved") = CType(.FindControl("hdnFooterSaved"), HtmlInputHidden).Value
                    drNewCtrls("Cancel") = CType(.FindControl("hdnFooterCancel"), HtmlInputHidden).Value
                    drNewCtrls("InOutTime") = CType(.FindControl("txtFooterTime"), HtmlInputText).Value

                    drNewCtrls("ByMouthItemName") = CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Value
                    drNewCtrls("ByMouthItemCode") = CType(.FindControl("hdnFooterFirstIn"), HtmlInputHidden).Value
                    drNewCtrls("ByMouthItemVal") = CType(.FindControl("txtFooterFirstInValue"), HtmlInputText).Value

                    drNewCtrls("IVItemName") = CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Value
                    drNewCtrls("IVItemCode") = CType(.FindControl("hdnFooterSecondIn"), HtmlInputHidden).Value
                    drNewCtrls("IVItemVal") = CType(.FindControl("txtFooterSecondInValue"), HtmlInputText).Value

                    drNewCtrls("TotalIn") = CType(.FindControl("txtFooterThirdInValue"), HtmlInputText).Value ' TotalIn =Byitem + ivitem
                    drNewCtrls("BladderIrreg") = CType(.FindControl("txtFooterBladderIrrsTotalValue"), HtmlInputText).Value
                    drNewCtrls("UrineOutVal") = CType(.FindControl("txtFooterFirstOutValue"), HtmlInputText).Value
                    drNewCtrls("GILossRyansTube") = CType(.FindControl("txtFooterSecondOutValueRyans"), HtmlInputText).Value

                    drNewCtrls("GILossOtherItemName") = CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Value
                    drNewCtrls("GILossOtherItemCode") = CType(.FindControl("hdnFooterFourthOut"), HtmlInputHidden).Value
                    drNewCtrls("GILossOtherValue") = CType(.FindControl("txtFooterSecondOutValueOther"), HtmlInputText).Value


                    drNewCtrls("GILossStool") = CType(.FindControl("txtFooterSecondOutValueStool"), HtmlTextArea).Value
                    drNewCtrls("DrainOutVal") = CType(.FindControl("txtFooterThirdOutValue"), HtmlInputText).Value
                    drNewCtrls("TotalOut") = CType(.FindControl("txtFooterOutTotalValue"), HtmlInputText).Value
                    drNewCtrls("InOutBal") = CType(.FindControl("txtFooterBalanceValue"), HtmlInputText).Value
                    drNewCtrls("InOutRemarks") = CType(.FindControl("txtObserAndRemark"), HtmlTextArea).Value

                    ' Only a new row is added; an edited row is already part of the table.
                    If Not dtRepeaterHeader.Select("ItemSlno='" & CType(.FindControl("hdnFooterItemSlno"), HtmlInputHidden).Value & "'").Count <> 0 Then
                        dtRepeaterHeader.Rows.Add(drNewCtrls)
                    End If

                End With

                ' Rebinding recreates the header, items and footer, so the footer inputs return to
                ' their markup defaults and ItemDataBound hides cancelled rows. CalculateSumTotal
                ' then writes the totals into the new header.
                dtRepeaterHeader.AcceptChanges()
                rptr_InOutEntry.DataSource = dtRepeaterHeader
                rptr_InOutEntry.DataBind()

                ' Focus goes back to the time input of the fresh footer, ready for the next entry.
                rptr_InOutEntry.Controls(rptr_InOutEntry.Controls.Count - 1).Controls(0).FindControl("txtFooterTime").Focus()
                CalculateSumTotal()
            Case "EditRow"

                ' Finds the item whose ItemSlno equals the command argument and copies its hidden
                ' values into the footer inputs, without rebinding. The totals are then recomputed
                ' without that row, while its own item stays in the grid until AddRow overwrites
                ' it.
                For iEditLoopCount As Integer = 0 To rptr_InOutEntry.Items.Count - 1
                    If e.CommandArgument = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_ItemSlno"), HtmlInputHidden).Value Then
                        With rptr_InOutEntry.Controls(rptr_InOutEntry.Controls.Count - 1).Controls(0)
                            CType(.FindControl("hdnFooterItemSlno"), HtmlInputHidden).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_ItemSlno"), HtmlInputHidden).Value
                            CType(.FindControl("hdnFooterDbSlno"), HtmlInputHidden).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_DbSlno"), HtmlInputHidden).Value
                            CType(.FindControl("hdnFooterSaved"), HtmlInputHidden).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_Save"), HtmlInputHidden).Value
                            CType(.FindControl("hdnFooterCancel"), HtmlInputHidden).Value = (CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_Cancel"), HtmlInputHidden).Value)

                            CType(.FindControl("txtFooterTime"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_InOutTime"), HtmlInputHidden).Value

                            CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_ByMouthItemName"), HtmlInputHidden).Value
                            CType(.FindControl("hdnFooterFirstIn"), HtmlInputHidden).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_ByMouthItemCode"), HtmlInputHidden).Value
                            CType(.FindControl("txtFooterFirstInValue"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_ByMouthItemVal"), HtmlInputHidden).Value

                            CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_IVItemName"), HtmlInputHidden).Value
                            CType(.FindControl("hdnFooterSecondIn"), HtmlInputHidden).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_IVItemCode"), HtmlInputHidden).Value
                            CType(.FindControl("txtFooterSecondInValue"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_IVItemVal"), HtmlInputHidden).Value

                            CType(.FindControl("txtFooterThirdInValue"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_TotalIn"), HtmlInputHidden).Value

                            CType(.FindControl("txtFooterBladderIrrsTotalValue"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_BladderIrreg"), HtmlInputHidden).Value
                            CType(.FindControl("txtFooterFirstOutValue"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_UrineOutVal"), HtmlInputHidden).Value
                            CType(.FindControl("txtFooterSecondOutValueRyans"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_GILossRyansTube"), HtmlInputHidden).Value


                            CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_GILossOtherItemName"), HtmlInputHidden).Value
                            CType(.FindControl("hdnFooterFourthOut"), HtmlInputHidden).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_GILossOtherItemCode"), HtmlInputHidden).Value

                            CType(.FindControl("txtFooterSecondOutValueOther"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_GILossOtherValue"), HtmlInputHidden).Value

                            CType(.FindControl("txtFooterSecondOutValueStool"), HtmlTextArea).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_GILossStool"), HtmlInputHidden).Value
                            CType(.FindControl("txtFooterThirdOutValue"), HtmlInputText).Value = (CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_DrainOutVal"), HtmlInputHidden).Value)

                            CType(.FindControl("txtFooterOutTotalValue"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_TotalOut"), HtmlInputHidden).Value
                            CType(.FindControl("txtFooterBalanceValue"), HtmlInputText).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_InOutBal"), HtmlInputHidden).Value
                            CType(.FindControl("txtObserAndRemark"), HtmlTextArea).Value = CType(rptr_InOutEntry.Items(iEditLoopCount).FindControl("hdn_InOutRemarks"), HtmlInputHidden).Value
                        End With
                    End If
                Next
                CalculateSumTotal(e.CommandArgument)
            Case "CancelRow"

                'UPDATE THE COLLECTION
                With rptr_InOutEntry
                    ' *******Exploit the code for row count***********
                    dtRepeaterHeader.Clear()
                    ' Rebuilds the table as AddRow does, flags the chosen row C, and rebinds. The
                    ' row stays in the table and in Items, hidden by ItemDataBound, and
                    ' CalculateSumTotal and Save skip it.
                    For iHeaderLoopCount As Integer = 0 To rptr_InOutEntry.Items.Count - 1
                        drNew = dtRepeaterHeader.NewRow()
                        drNew("ItemSlno") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_ItemSlno"), HtmlInputHidden).Value)
                        drNew("DbSlno") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_DbSlno"), HtmlInputHidden).Value)
                        drNew("Saved") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_Save"), HtmlInputHidden).Value)
                        drNew("Cancel") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_Cancel"), HtmlInputHidden).Value)
                        drNew("InOutTime") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_InOutTime"), HtmlInputHidden).Value)

                        drNew("ByMouthItemName") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_ByMouthItemName"), HtmlInputHidden).Value)
                        drNew("ByMouthItemCode") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_ByMouthItemCode"), HtmlInputHidden).Value)
                        drNew("ByMouthItemVal") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_ByMouthItemVal"), HtmlInputHidden).Value)

                        drNew("IVItemName") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_IVItemName"), HtmlInputHidden).Value)
                        drNew("IVItemCode") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_IVItemCode"), HtmlInputHidden).Value)
                        drNew("IVItemVal") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_IVItemVal"), HtmlInputHidden).Value)
                        drNew("TotalIn") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_TotalIn"), HtmlInputHidden).Value)
                        drNew("BladderIrreg") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_BladderIrreg"), HtmlInputHidden).Value)
                        drNew("UrineOutVal") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_UrineOutVal"), HtmlInputHidden).Value)
                        drNew("GILossRyansTube") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_GILossRyansTube"), HtmlInputHidden).Value)

                        drNew("GILossOtherItemName") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_GILossOtherItemName"), HtmlInputHidden).Value)
                        drNew("GILossOtherItemCode") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_GILossOtherItemCode"), HtmlInputHidden).Value)
                        drNew("GILossOtherValue") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_GILossOtherValue"), HtmlInputHidden).Value)

                        drNew("GILossStool") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_GILossStool"), HtmlInputHidden).Value)
                        drNew("DrainOutVal") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_DrainOutVal"), HtmlInputHidden).Value)


                        drNew("TotalOut") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_TotalOut"), HtmlInputHidden).Value)
                        drNew("InOutBal") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_InOutBal"), HtmlInputHidden).Value)
                        drNew("InOutRemarks") = (CType(.Items(iHeaderLoopCount).FindControl("hdn_InOutRemarks"), HtmlInputHidden).Value)

                        'starage variable for itemslno
                        ControlSlno = CInt(Val(CType(.Items(iHeaderLoopCount).FindControl("hdn_ItemSlno"), HtmlInputHidden).Value))
                        dtRepeaterHeader.Rows.Add(drNew)
                    Next
                End With
                ' *******PICK THE DR FOR UPDATION AND SET TO CANCEL***************
                drNew = dtRepeaterHeader.Select("ItemSlno='" & e.CommandArgument.ToString & "'").FirstOrDefault
                drNew("Cancel") = "C"
                dtRepeaterHeader.AcceptChanges()
                rptr_InOutEntry.DataSource = dtRepeaterHeader
                rptr_InOutEntry.DataBind()

                CalculateSumTotal()
            Case "ClearRow"
                ' Empties the footer so the next AddRow creates a new row rather than updating
                ' one. Recomputing the totals over all uncancelled rows brings back a row that
                ' EditRow had left out.
                With rptr_InOutEntry.Controls(rptr_InOutEntry.Controls.Count - 1).Controls(0)
                    CType(.FindControl("hdnFooterItemSlno"), HtmlInputHidden).Value = ""
                    CType(.FindControl("hdnFooterDbSlno"), HtmlInputHidden).Value = ""
                    ' Saved is set to N for the next row, while rows loaded from the database
                    ' carry Y.
                    CType(.FindControl("hdnFooterSaved"), HtmlInputHidden).Value = "N"
                    CType(.FindControl("hdnFooterCancel"), HtmlInputHidden).Value = ""
                    CType(.FindControl("txtFooterTime"), HtmlInputText).Value = ""

                    CType(.FindControl("txtFooterFirstIn"), HtmlInputText).Value = ""
                    CType(.FindControl("hdnFooterFirstIn"), HtmlInputHidden).Value = ""
                    CType(.FindControl("txtFooterFirstInValue"), HtmlInputText).Value = ""

                    CType(.FindControl("txtFooterSecondIn"), HtmlInputText).Value = ""
                    CType(.FindControl("hdnFooterSecondIn"), HtmlInputHidden).Value = ""
                    CType(.FindControl("txtFooterSecondInValue"), HtmlInputText).Value = ""

                    CType(.FindControl("txtFooterThirdInValue"), HtmlInputText).Value = ""
                    CType(.FindControl("txtFooterBladderIrrsTotalValue"), HtmlInputText).Value = ""

                    CType(.FindControl("txtFooterFirstOutValue"), HtmlInputText).Value = ""
                    CType(.FindControl("txtFooterSecondOutValueRyans"), HtmlInputText).Value = ""

                    CType(.FindControl("txtFooterFourthOut"), HtmlInputText).Value = ""
                    CType(.FindControl("hdnFooterFourthOut"), HtmlInputHidden).Value = ""
                    CType(.FindControl("txtFooterSecondOutValueOther"), HtmlInputText).Value = ""
                    CType(.FindControl("txtFooterSecondOutValueStool"), HtmlTextArea).Value = ""
                    CType(.FindControl("txtFooterThirdOutValue"), HtmlInputText).Value = ""
                    CType(.FindControl("txtFooterOutTotalValue"), HtmlInputText).Value = ""

                    CType(.FindControl("txtFooterBalanceValue"), HtmlInputText).Value = ""
                    CType(.FindControl("txtObserAndRemark"), HtmlTextArea).Value = ""

                End With
                CalculateSumTotal()
        End Select

    End Sub

    Protected Sub rptr_InOutEntry_ItemDataBound(sender As Object, e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptr_InOutEntry.ItemDataBound
        ' Hides items flagged C as they are bound; they remain in the Items collection and are
        ' still read by the rebuild loops.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            If CType(e.Item.FindControl("hdn_Cancel"), HtmlInputHidden).Value = "C" Then
                e.Item.Visible = False
            End If
        End If
    End Sub

    Protected Sub rptr_InOutEntry_PreRender(sender As Object, e As System.EventArgs) Handles rptr_InOutEntry.PreRender
        ' PreRender runs on every request after the event handlers, so the header captions and
        ' keys survive any DataBind done in those handlers. ResetRepeater is requested on every
        ' render as well.
        SetHeaderForIntakeOutputEntryTable()
        _genFun.RunScript(Me, "ResetRepeater()", False)
    End Sub

    ''' <summary>The item pickers' source: the items of a category whose names contain the typed text.</summary>
    <System.Web.Services.WebMethod()>
    Public Shared Function GetIntakeOutputItems(ByVal categKey As String, ByVal search As String) As Object
        ' Each row becomes an object with label and code taken from itemname and itemcode. As a
        ' shared WebMethod it has no page instance, so it cannot touch the page's controls or view
        ' state.
        Return New IntakeOutputBLL().GetIntakeOutputItems(categKey, search).Rows.Cast(Of DataRow).Select(Function(dr) New With {.label = dr("itemname"), .code = dr("itemcode")}).ToArray()
    End Function

    Protected Sub btSave_Click(sender As Object, e As EventArgs) Handles btSave.Click
        ' Validates the page and saves. On success it stores the returned SLNO in hdnDbserialNo so
        ' the next save sends it, then rebuilds the history, because Page_Load built it before
        ' this save. A Nothing result from Save shows a generic error instead.
        If ValidatePage() Then
            Dim objdto As IntakeOutputDto = Save()
            If Not IsNothing(objdto) Then
                hdnDbserialNo.Value = objdto.SLNO
                ShowPatientInOutSummary()
                ShowMessage("Data Saved")
            Else
                _genFun.RunScript(Me, "ShowError('Error','Error while Save')", False)
            End If

        End If
    End Sub

End Class
