<%@ Page Language="vb" AutoEventWireup="false" Inherits="NS_IntakeOutputEntry" CodeBehind="../IntakeOutputEntry.aspx.vb" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title>Intake Outlet Entry</title>
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../css/NSStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../node_modules/jquery-ui/dist/themes/cupertino/jquery-ui.min.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/jquery.datetimepicker.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/jquery-DT-pagination.css" rel="stylesheet" type="text/css" />
    <script src="../node_modules/jquery/dist/jquery.min.js" type="text/javascript"></script>
    <script src="../node_modules/jquery-ui/dist/jquery-ui.min.js" type="text/javascript"></script>
    <script src="IntakeOutputEntryNew.js" type="text/javascript"></script>
    <style type="text/css">
        .INBCol
        {
            background-color: #C2D7F9;
        }
        .OUTCol
        {
            background-color: #FFA18B;
        }
    </style>
</head>
<body>
    <form id="IntakeOutputEvtryForm" runat="server">
    <div id="SummaryDiv">
        <asp:ScriptManager ID="ScriptManager1" runat="server">
        </asp:ScriptManager>
        <div id="divMessage" style="display: none; position: fixed; top: 10px; right: 10px; padding: 8px 16px;
            background-color: #C2D7F9; font-weight: bold;">
        </div>
        <div id="div_pageState">
            <input type="hidden" runat="server" id="hdnBedCode" />
            <input type="hidden" runat="server" id="hdnInpatNo" />
            <input type="hidden" runat="server" id="hdnpatNo" />
            <asp:UpdatePanel ID="UpdatePanelIntakeOutputEntry" runat="server">
                <ContentTemplate>
                    <div class="bedshift_popup_lft">
                        <div class="bedshift_popup_txt1">
                            Patient ID</div>
                        <div runat="server" id="divLbl_pId" class="bedshift_popup_txt2">
                        </div>
                        <div class="Clear">
                        </div>
                        <div class="bedshift_popup_txt1">
                            Ip No.
                        </div>
                        <div runat="server" id="divLbl_IpNo" class="bedshift_popup_txt2">
                        </div>
                        <div class="Clear">
                        </div>
                        <div class="bedshift_popup_txt1">
                            Nursing Station</div>
                        <div runat="server" id="divLbl_NursingStation" class="bedshift_popup_txt2">
                        </div>
                        <div class="Clear">
                        </div>
                        <div class="bedshift_popup_txt1">
                            Doctor
                        </div>
                        <div runat="server" id="div_Doctor" class="bedshift_popup_txt2">
                        </div>
                        <div class="bedshift_popup_lft">
                            <div class="bedshift_popup_txt1">
                                Name</div>
                            <div runat="server" id="divLbl_PatientName" class="bedshift_popup_txt2">
                                , &nbsp; <span></span>
                            </div>
                            <div class="Clear">
                            </div>
                            <div class="bedshift_popup_txt1">
                                Admission Date</div>
                            <div runat="server" id="divLbl_AdmitDate" class="bedshift_popup_txt2">
                            </div>
                            <div class="Clear">
                            </div>
                            <div class="bedshift_popup_txt1">
                                Bed</div>
                            <div runat="server" id="divLbl_BedNo" class="bedshift_popup_txt2">
                            </div>
                            <div class="Clear">
                            </div>
                            <div class="bedshift_popup_txt1">
                                Weight(kg)
                            </div>
                            <div class="bedshift_popup_txt2">
                                <input style="text-align: right" runat="server" id="txt_PatWeight" class="Mandatory jumpFocusToNext"
                                    type="text" value="0" maxlength="3" onkeypress="return numDotOnly(event);" />
                            </div>
                        </div>
                        <div class="Clear">
                        </div>
                        <div class="bedshift_lin">
                        </div>
                        <div>
                            <input type="hidden" runat="server" id="hdnPageState" value="I" />
                            <input type="hidden" runat="server" id="hdnDbserialNo" value="" />
                        </div>
                        <div id="EntryDiv" style="display: block; max-height: 360px; overflow-y: auto;" class="LGBorder LGShadow">
                            <asp:Repeater ID="rptr_InOutEntry" runat="server">
                                <HeaderTemplate>
                                    <table style="width: 100%; padding-left: 0px; padding-right: 0px; border-collapse: collapse;"
                                        cellpadding="0" cellspacing="0" class="ListGridSummary" border="1">
                                        <tr style="height: 20px">
                                            <th rowspan="2" width="90%" style="width: 15px;">
                                                <asp:Label ID="lblFirstIn" runat="server" Text=""></asp:Label>
                                                <input type="hidden" id="hdnFirstIn" runat="server" />
                                            </th>
                                            <th colspan="2">
                                                <asp:Label ID="lblSecondIn" runat="server" Text=""></asp:Label>
                                                <input type="hidden" id="hdnSecondIn" runat="server" />
                                            </th>
                                            <th colspan="1">
                                                <asp:Label ID="lblThirdIn" runat="server" Text=""></asp:Label>
                                                <input type="hidden" id="hdnThirdIn" runat="server" />
                                            </th>
                                            <th colspan="2" style="display: none">
                                                <asp:Label ID="lblFirstOut" runat="server" Text=""></asp:Label>
                                                <input type="hidden" id="hdnFirstOut" runat="server" />
                                            </th>
                                            <th colspan="4">
                                                <asp:Label ID="lblSecondOut" runat="server" Text=""></asp:Label>
                                                <input type="hidden" id="hdnSecondOut" runat="server" />
                                            </th>
                                            <th colspan="1">
                                                <asp:Label ID="lblThirdOut" runat="server" Text=""></asp:Label>
                                                <input type="hidden" id="hdnThirdOut" runat="server" />
                                            </th>
                                            <th colspan="2" style="display: none">
                                                <asp:Label ID="lblFourthOut" runat="server" Text=""></asp:Label>
                                                <input type="hidden" id="hdnFourthOut" runat="server" />
                                            </th>
                                            <th colspan="2" style="display: none">
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtFirstInTotal" />
                                                <input type="hidden" runat="server" id="hdnFirstInTotal" />
                                            </th>
                                            <th colspan="2">
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtSecondInTotal" />
                                                <input type="hidden" runat="server" id="hdnSecondInTotal" />
                                            </th>
                                            <th colspan="1">
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtThirdInTotal" />
                                                <input type="hidden" runat="server" id="hdnThirdInTotal" />
                                            </th>
                                            <th>
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtInTotal" />
                                                <input type="hidden" runat="server" id="hdnInTotal" />
                                            </th>
                                            <th colspan="1">
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtFirstOutTotal" />
                                                <input type="hidden" runat="server" id="hdnFirstOutTotal" />
                                            </th>
                                            <th>
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtHeadSecondOutValueRyans" />
                                                <input type="hidden" runat="server" id="hdnHeadSecondOutValueRyans" />
                                            </th>
                                            <th colspan="2">
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtHeadSecondOutValueOther" />
                                                <input type="hidden" runat="server" id="hdnHeadSecondOutValueOther" />
                                            </th>
                                            <th>
                                                <input type="text" style="width: 32px; text-align: right; display: none" disabled="disabled"
                                                    runat="server" id="txtHeadSecondOutValueStool" />
                                                <input type="hidden" runat="server" id="hdnHeadSecondOutValueStool" />
                                            </th>
                                            <th colspan="1">
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtThirdOutTotal" />
                                                <input type="hidden" runat="server" id="hdnThirdOutTotal" />
                                            </th>
                                            <th colspan="2" style="display: none">
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtFourthOutTotal" />
                                                <input type="hidden" runat="server" id="hdnFourthOutTotal" />
                                            </th>
                                            <th>
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtOutTotal" />
                                                <input type="hidden" runat="server" id="hdnOutTotal" />
                                            </th>
                                            <th>
                                                <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                    id="txtBalanceTotal" />
                                                <input type="hidden" runat="server" id="hdnBalanceTotal" />
                                            </th>
                                        </tr>
                                        <tr>
                                            <th>
                                                <input type="text" style="width: 62px" disabled="disabled" runat="server" id="txtDate" />
                                            </th>
                                        </tr>
                                </HeaderTemplate>
                                <ItemTemplate>
                                    <tr>
                                        <td style="width: 1px">
                                            <input type="hidden" runat="server" id="hdn_ItemSlno" value='<%#Container.DataItem("ItemSlno") %>' />
                                            <input type="hidden" runat="server" id="hdn_DbSlno" value='<%#Container.DataItem("DbSlno") %>' />
                                            <input type="hidden" runat="server" id="hdn_Save" value='<%#Container.DataItem("Saved") %>' />
                                            <input type="hidden" runat="server" id="hdn_Cancel" value='<%#Container.DataItem("Cancel") %>' />
                                            <input type="hidden" runat="server" id="hdn_InOutTime" value='<%#Container.DataItem("InOutTime") %>' />
                                            <input type="hidden" runat="server" id="hdn_ByMouthItemName" value='<%#Container.DataItem("ByMouthItemName") %>' />
                                            <input type="hidden" runat="server" id="hdn_ByMouthItemCode" value='<%#Container.DataItem("ByMouthItemCode") %>' />
                                            <input type="hidden" runat="server" id="hdn_ByMouthItemVal" value='<%#Container.DataItem("ByMouthItemVal") %>' />
                                            <input type="hidden" runat="server" id="hdn_IVItemName" value='<%#Container.DataItem("IVItemName") %>' />
                                            <input type="hidden" runat="server" id="hdn_IVItemCode" value='<%#Container.DataItem("IVItemCode") %>' />
                                            <input type="hidden" runat="server" id="hdn_IVItemVal" value='<%#Container.DataItem("IVItemVal") %>' />
                                            <input type="hidden" runat="server" id="hdn_TotalIn" value='<%#Container.DataItem("TotalIn") %>' />
                                            <input type="hidden" runat="server" id="hdn_BladderIrreg" value='<%#Container.DataItem("BladderIrreg") %>' />
                                            <input type="hidden" runat="server" id="hdn_UrineOutVal" value='<%#Container.DataItem("UrineOutVal") %>' />
                                            <input type="hidden" runat="server" id="hdn_GILossRyansTube" value='<%#Container.DataItem("GILossRyansTube") %>' />
                                            <input type="hidden" runat="server" id="hdn_GILossOtherItemName" value='<%#Container.DataItem("GILossOtherItemName") %>' />
                                            <input type="hidden" runat="server" id="hdn_GILossOtherItemCode" value='<%#Container.DataItem("GILossOtherItemCode") %>' />
                                            <input type="hidden" runat="server" id="hdn_GILossOtherValue" value='<%#Container.DataItem("GILossOtherValue") %>' />
                                            <input type="hidden" runat="server" id="hdn_GILossStool" value='<%#Container.DataItem("GILossStool") %>' />
                                            <input type="hidden" runat="server" id="hdn_DrainOutVal" value='<%#Container.DataItem("DrainOutVal") %>' />
                                            <input type="hidden" runat="server" id="hdn_TotalOut" value='<%#Container.DataItem("TotalOut") %>' />
                                            <input type="hidden" runat="server" id="hdn_InOutBal" value='<%#Container.DataItem("InOutBal") %>' />
                                            <input type="hidden" runat="server" id="hdn_InOutRemarks" value='<%#Container.DataItem("InOutRemarks") %>' />
                                            <%#Container.ItemIndex + 1%>
                                        </td>
                                        <td>
                                            <%#Container.DataItem("InOutTime")%>
                                        </td>
                                        <td>
                                            <%#Container.DataItem("ByMouthItemName") %>
                                        </td>
                                        <td style="text-align: right; padding-right: 2px">
                                            <%#Container.DataItem("ByMouthItemVal") %>
                                        </td>
                                        <td>
                                            <%#Container.DataItem("IVItemName")%>
                                        </td>
                                        <td style="text-align: right; padding-right: 2px">
                                            <%#Container.DataItem("IVItemVal")%>
                                        </td>
                                        <td style="text-align: right; padding-right: 2px">
                                            <%#Container.DataItem("TotalIn")%>
                                        </td>
                                        <td style="text-align: right; padding-right: 2px">
                                            <%#Container.DataItem("BladderIrreg")%>
                                        </td>
                                        <td style="text-align: right; padding-right: 2px">
                                            <%#Container.DataItem("UrineOutVal")%>
                                        </td>
                                        <td style="text-align: right; padding-right: 2px">
                                            <%#Container.DataItem("GILossRyansTube")%>
                                        </td>
                                        <td>
                                            <%#Container.DataItem("GILossOtherItemName")%>
                                        </td>
                                        <td style="text-align: right; padding-right: 2px">
                                            <%#Container.DataItem("GILossOtherValue")%>
                                        </td>
                                        <td style="width: 70px">
                                            <asp:Label runat="server" Text='<%#Container.DataItem("GILossStool") %>'
                                                Style="white-space: pre-wrap; word-break: break-word;"></asp:Label>
                                        </td>
                                        <td style="text-align: right; padding-right: 2px">
                                            <%#Container.DataItem("DrainOutVal")%>
                                        </td>
                                        <td style="text-align: right; padding-right: 2px">
                                            <%#Container.DataItem("TotalOut")%>
                                        </td>
                                        <td style="text-align: right; padding-right: 2px">
                                            <%#Container.DataItem("InOutBal")%>
                                        </td>
                                        <td style="width: 70px">
                                            <asp:Label ID="LblRemarks" runat="server" Text='<%#Container.DataItem("InOutRemarks")%>' Style="white-space: pre-wrap; word-break: break-word;"></asp:Label>
                                        </td>
                                        <td>
                                            <asp:ImageButton runat="server" CssClass='NewButton listingBtn'
                                                ImageUrl="../Img/Edit.png" CommandName="EditRow" CommandArgument='<%#Container.DataItem("ItemSlno") %>'
                                                ID="ImageButton1" ToolTip="Edit" />
                                        </td>
                                        <td>
                                            <asp:ImageButton runat="server" ID="ImageButton2" CommandName="CancelRow"
                                                CssClass="NewButton listingBtn" CommandArgument='<%#Container.DataItem("ItemSlno") %>'
                                                ImageUrl="../Img/Clear.png" ToolTip="Cancel" />
                                        </td>
                                    </tr>
                                </ItemTemplate>
                                <FooterTemplate>
                                    <tr>
                                        <th>
                                            <input type="hidden" runat="server" id="hdnFooterItemSlno" />
                                            <input type="hidden" runat="server" id="hdnFooterDbSlno" />
                                            <input type="hidden" runat="server" id="hdnFooterSaved" value="N" />
                                            <input type="hidden" runat="server" id="hdnFooterCancel" />
                                        </th>
                                        <th>
                                            <input type="text" style="width: 62px" runat="server" id="txtFooterTime" class="Mandatory" />
                                        </th>
                                        <th>
                                            <input type="text" class="clsDictList" style="width: 62px" runat="server" id="txtFooterFirstIn" />
                                            <input type="hidden" runat="server" id="hdnFooterFirstIn" />
                                        </th>
                                        <th>
                                            <input type="text" class="CalcTotal" style="width: 32px; text-align: right;" runat="server"
                                                id="txtFooterFirstInValue" onkeypress="return numDotOnly(event);" maxlength="4" />
                                        </th>
                                        <th>
                                            <input type="text" class="clsDictList" style="width: 62px" runat="server" id="txtFooterSecondIn" />
                                            <input type="hidden" runat="server" id="hdnFooterSecondIn" />
                                        </th>
                                        <th>
                                            <input type="text" class="CalcTotal" style="width: 32px; text-align: right;" runat="server"
                                                id="txtFooterSecondInValue" onkeypress="return numDotOnly(event);" maxlength="4" />
                                        </th>
                                        <th style="display: none">
                                            <input type="text" class="clsDictList" style="width: 62px" runat="server" id="txtFooterThirdIn" />
                                            <input type="hidden" runat="server" id="hdnFooterThirdIn" />
                                        </th>
                                        <th>
                                            <input type="text" style="width: 25px; text-align: right;" runat="server" id="txtFooterThirdInValue"
                                                disabled="disabled" maxlength="4" />
                                        </th>
                                        <th>
                                            <input type="text" class="CalcTotal" style="width: 32px; text-align: right;" runat="server"
                                                id="txtFooterBladderIrrsTotalValue" onkeypress="return numDotOnly(event);" maxlength="4" />
                                        </th>
                                        <th style="display: none">
                                            <input type="text" class="clsDictList" style="width: 62px" runat="server" id="txtFooterFirstOut" />
                                            <input type="hidden" runat="server" id="hdnFooterFirstOut" />
                                        </th>
                                        <th>
                                            <input type="text" class="CalcTotal" style="width: 32px; text-align: right;" runat="server"
                                                id="txtFooterFirstOutValue" onkeypress="return numDotOnly(event);" maxlength="4" />
                                        </th>
                                        <th>
                                            <input type="text" class="CalcTotal" style="width: 32px; text-align: right;" runat="server"
                                                id="txtFooterSecondOutValueRyans" onkeypress="return numDotOnly(event);" maxlength="4" />
                                        </th>
                                        <th>
                                            <input type="text" class="clsDictList" style="width: 62px" runat="server" id="txtFooterFourthOut" />
                                            <input type="hidden" runat="server" id="hdnFooterFourthOut" />
                                        </th>
                                        <th>
                                            <input type="text" class="CalcTotal" style="width: 32px; text-align: right;" runat="server"
                                                id="txtFooterSecondOutValueOther" onkeypress="return numDotOnly(event);" maxlength="4" />
                                        </th>
                                        <th>
                                            <textarea style="width: 70px;" id="txtFooterSecondOutValueStool" runat="server" maxlength="50"></textarea>
                                            <select id="sel_passed" runat="server" style="width: 80px; display: none">
                                                <option value="">--NIL--</option>
                                                <option value="P">Passed</option>
                                            </select>
                                        </th>
                                        <th style="display: none">
                                            <input type="text" class="clsDictList" style="width: 62px" runat="server" id="txtFooterThirdOut" />
                                            <input type="hidden" runat="server" id="hdnFooterThirdOut" />
                                        </th>
                                        <th>
                                            <input type="text" class="CalcTotal" style="width: 32px; text-align: right;" runat="server"
                                                id="txtFooterThirdOutValue" onkeypress="return numDotOnly(event);" maxlength="4" />
                                        </th>
                                        <th style="display: none">
                                        </th>
                                        <th style="display: none">
                                            <input type="text" class="CalcTotal" style="width: 32px; text-align: right;" runat="server"
                                                id="txtFooterFourthOutValue" maxlength="4" />
                                        </th>
                                        <th>
                                            <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                id="txtFooterOutTotalValue" maxlength="4" />
                                        </th>
                                        <th>
                                            <input type="text" style="width: 32px; text-align: right;" disabled="disabled" runat="server"
                                                id="txtFooterBalanceValue" maxlength="4" />
                                        </th>
                                        <th>
                                            <textarea runat="server" id="txtObserAndRemark" style="width: 70px;" maxlength="50"></textarea>
                                        </th>
                                        <th>
                                            <asp:ImageButton runat="server" ImageUrl="../Img/OK.png"
                                                Style="padding: 2px" CommandName="AddRow" CssClass="NewButton listingBtn"
                                                ID="ImagebtnAdd" ToolTip="Add Item" TabIndex="15" />
                                        </th>
                                        <th>
                                            <asp:ImageButton runat="server" ImageUrl="../Img/Clear.png"
                                                Style="padding: 2px" ToolTip="Clear" CommandName="ClearRow"
                                                CssClass="NewButton listingBtn" ID="ImagebtnClear" TabIndex="16" />
                                        </th>
                                    </tr>
                                    </table>
                                </FooterTemplate>
                            </asp:Repeater>
                        </div>
                        <div class="Clear">
                        </div>
                        <div id="ListHistory" runat="server" style="display: none; max-height: 360px; overflow-y: auto;"
                            class="LGBorder LGShadow">
                        </div>
                        <div class="Clear">
                        </div>
                        <div class="ToolDiv" style="position: fixed; bottom: -4px; left: 0px; width: 100%;
                            padding: 10px; display: block">
                            <input type="button" runat="server" id="ViewButton" class='NewButton' onclick="DisplayPreviousEntryView()"
                                value="View Previous" style="padding: 5px; height: 37px; width: 100px;" />
                            <input type="button" runat="server" id="btPrint" class='NewButton' onclick="ShowSummaryPage()"
                                value="Print" style="padding: 5px; height: 37px; width: 100px;
                        display: none" />
                            <asp:Button runat="server" class="NewButton" Text="Save[Alt + S]"
                                Style="padding: 5px;
                        height: 37px; width: 100px; top: 0px; left: 0px;" UseSubmitBehavior="false"
                                ID="btSave" />
                            <input name="CloseButton" type="button" class="NewButton" id="CloseButton" value=" Close "
                                style="padding: 5px; height: 37px; width: 100px;" />
                        </div>
                </ContentTemplate>
            </asp:UpdatePanel>
        </div>
    <div style="width: 100%; height: 600px; display: none" id="divPrintSummary">
        <iframe style="width: 100%; height: 100%" id="iframePrintSummary"></iframe>
    </div>
    </form>
</body>
</html>
