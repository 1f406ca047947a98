<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="SelectBagsWithStatus.aspx.vb"
    Inherits="BloodBank_SelectBagsWithStatus" EnableEventValidation="false" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title>Blood Bank :: Display Bags With Status</title>
    <link rel="stylesheet" type="text/css" href="../css/EMRStyle.css" />
    <link rel="stylesheet" type="text/css" href="../css/EMRPatientRecord.css" />
    <link href="../node_modules/jquery-ui/dist/themes/cupertino/jquery-ui.min.css" rel="stylesheet" />
    <link rel="stylesheet" type="text/css" href="../CSS/jquery-DT-pagination.css" />
    <script type="text/javascript" src="../node_modules/jquery/dist/jquery.min.js"></script>
    <script type="text/javascript" src="../node_modules/jquery-ui/dist/jquery-ui.min.js"></script>
    <script type="text/javascript" src="../js/datetimepicker.js"></script>
    <script type="text/javascript" language="Javascript">
        function OnlyNumbers(e) {
            if (window.event) evt = event;
            else evt = e;
            var iKeyCode = evt.keyCode
            if (iKeyCode > 31 && (iKeyCode < 48 || iKeyCode > 57)) {
                return false;
            }
        }
        function OnNumericOnly() {

            var iKeyCode;
            if (window.event)
                iKeyCode = window.event.keyCode;
            else if (e.which)
                iKeyCode = e.which;

            if (((iKeyCode >= 48 && iKeyCode <= 57) || iKeyCode == 13) ||
                    ((iKeyCode >= 96) && (iKeyCode <= 105)) || iKeyCode == 8 || iKeyCode == 9 || iKeyCode == 37 || iKeyCode == 38 || iKeyCode == 39 || iKeyCode == 40 || (iKeyCode >= 186 && iKeyCode <= 191) || (iKeyCode == 16 || iKeyCode == 219) || iKeyCode == 46)
                return true;
            return false;
        }
        // Shows a message of the code-behind to the user, titled with its kind (Warning, Info).
        function ShowError(kind, message) {
            $('<div></div>').text(message).dialog({ title: kind, modal: true,
                buttons: { OK: function () { $(this).dialog('close'); } }
            });
        }
        // Opens the dialog of a whole blood bag's separated components, whose table the
        // code-behind puts into hiddivcontent.
        function callComponentsDialog() {
            $('#divComponents').html($('#<%=hiddivcontent.ClientID %>').val()).dialog({ width: 700, modal: true });
        }
        function pageLoad(sender, args) {

            $(document).ready(function () {

                $('#<%=btnCloseImgUpload.ClientID %>').click(function () {

                    $("#divComponents").dialog("close");
                });
            });
        }
    </script>
    <style type="text/css">
        .pageNumBox
        {
            margin: 15px 10px 10px 15px;
            text-align: right;
        }
        
        .pageNumBox a
        {
            display: inline-block;
            width: auto;
            min-width: 20px;
            height: 20px;
            margin: auto 4px;
            cursor: pointer;
            background-color: #eee;
            border-radius: 5px;
            box-sizing: border-box;
            border: 1px solid rgba(0,0,0,0.2);
        }
        
        .pageNumBox a:hover
        {
            background: linear-gradient(to bottom, #fff 12%, #ddd 100%);
            background-clip: padding-box;
            box-shadow: 0 1px 0 rgba(0, 0, 0, 0.3), inset 0 1px 0 #fff;
        }
        .dataTable tfoot td
        {
            position: absolute;
        }
        
        .gdGenDetail
        {
            width: 100%;
            border-collapse: collapse;
            margin: 0 auto;
        }
        
        .gdGenDetail tr td
        {
            font: normal 12px/22px Arial,Sans-serif;
            color: #514f4f;
            padding: 3px 7px;
        }
        .SelectedDonorRow
        {
            background: #98FFBF;
            color: #08309d;
        }
        .trSelected
        {
            background: rgba(180, 202, 228, 0.93);
        }
        
        
        .divLoadStatus
        {
            background: #e7eefe;
            color: #28188d;
            height: 36px;
            width: 117% !important;
            z-index: 1002;
            padding: 7px;
            text-align: center;
            margin: -12px 0px 0px -292px;
            font: bold 20px Arial;
            border: 3px solid #beb4ff;
            border-top-right-radius: 15px;
            border-bottom-left-radius: 15px;
            -webkit-animation: fadeIn 1.5s ease-in-out;
            animation: fadeIn 1.5s ease-in-out;
            -webkit-animation-fill-mode: forwards;
            animation-fill-mode: forwards;
            visibility: hidden;
            opacity: 0;
            transition-delay: 0.2s;
        }
    </style>
</head>
<body>
    <div id="divPatientTitle" class="TitleDisplay" runat="server">
        Bags With Status
    </div>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>

            <asp:UpdateProgress ID="divLoadMessage" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus">
                    Processing.. Please Wait...</div>
            </ProgressTemplate>
        </asp:UpdateProgress>
        <div style="width: 100%; height: 100%; box-sizing: border-box;">
            <div style="">
        <asp:UpdatePanel ID="UPDpanel" runat="server">
            <ContentTemplate>
                <div style="width: 100%; height: 100%; box-sizing: border-box; padding: 7px;">
                    <table style="width: 97%; box-sizing: border-box; margin-top: -7px;" id="tblDiv">
                        <tr style="width: 100%; height: 100%;">
                            <td>
                                <table style="width: 100%;">
                                    <tr style="" class="">
                                        <td style="width: 30%;">
                                            Bag Status
                                            <asp:DropDownList ID="DRPbagStatus" Style="width: 90%" TabIndex="1"
                                                AutoPostBack="true" CssClass="Mandatory" runat="server">
                                            </asp:DropDownList>
                                        </td>
                                        <td style="width: 23%;">
                                            Component Name
                                            <asp:DropDownList ID="DRPcomponent" TabIndex="2" Style="width: 90%;" CssClass="Mandatory"
                                                runat="server">
                                            </asp:DropDownList>
                                                <td style="width: 23%;">
                                                    <span id="spnDateControl" runat="server">From
                                                <input id="txtFRMdate" onclick="javascript: NewCal('txtFRMdate', 'ddmmyyyy')" tabindex="3"
                                                    type="text" style="margin-left: 3px; width: 65px;" maxlength="30" placeholder="From" runat="server" />
                                                To<input id="txtTOdate" onclick="javascript: NewCal('txtTOdate', 'ddmmyyyy')" type="text"
                                                    tabindex="4" style="margin-left: 3px; width: 65px;" maxlength="30" placeholder="To" runat="server" />
                                                    </span>
                                                </td>
                                                <td style="width: 24%;">
                                                    <asp:Button ID="btnRptrSearch" CssClass="NewButton" TabIndex="21"
                                                ToolTip="Click to search" AccessKey="R" Text="Search [Alt+R]" UseSubmitBehavior="false"
                                                Style="cursor: pointer; margin-right: 18px; margin-top: -3px; width: 104px;height: 30px;"
                                                runat="server" />
                                                    <asp:Button ID="btnRptrClear" CssClass="NewButton" TabIndex="22"
                                                ToolTip="Click to clear" AccessKey="C" Text="Clear [Alt+C]" Style="cursor: pointer; margin-top: -3px; margin-left: -15px; width: 104px; height: 30px;" runat="server" />
                                        </td>
                                    </tr>
                                </table>
                            </td>
                        </tr>
                        <tr>
                            <td>
                                <div id="divIitem" runat="server" style="width: 100%; height: 100%; box-sizing: border-box; padding: 7px">
                                        <asp:Repeater ID="rptBloodBagStock" runat="server">
                                            <HeaderTemplate>
                                                <table id="tblStock" style="z-index: 0; width: 100%; padding: 0px; margin-top: 0px;" border="0" cellspacing="0"
                                                    cellpadding="5" align="center" class="CommonTable">
                                                    <thead>
                                                        <tr align="center" class="">
                                                            <th>Sl#
                                                            </th>
                                                            <th align="left">Bag#
                                                            </th>
                                                            <th align="left">Component
                                                            </th>
                                                            <th style="width: 120px; text-align: center; word-break: break-word;" class="thtdEC"
                                                                id="thEC" align="left">Extracted Components
                                                            </th>
                                                            <th align="left">Stocked Date
                                                            </th>
                                                            <th align="left">Expiry Date
                                                            </th>
                                                            <th align="left" style="white-space: normal">Status
                                                            </th>
                                                            <th align="left" style="white-space: normal">Reason
                                                            </th>
                                                            <th id="hidth1" style="" align="left" class='<%# If(DRPbagStatus.SelectedValue = "Discarded Items", "", "hideclass")%>'>Discarded Date
                                                            </th>
                                                            <th id="hidth2" align="left" class='<%# If(DRPbagStatus.SelectedValue = "Discarded Items", "", "hideclass")%>'>Discarded By
                                                            </th>
                                                        </tr>
                                                    </thead>
                                            </HeaderTemplate>
                                            <ItemTemplate>
                                                <tr class="" id=' <%# "SelectedDonorRow" & Container.DataItem("SlNo")%>'
                                                    style="height: 30px; cursor: pointer;">
                                                    <td align="left">
                                                        <%# Container.DataItem("SlNo")%>
                                                        <input type="hidden" id="hidSLno" runat="server" value='<%# Container.DataItem("SlNo")%>' />
                                                    </td>
                                                    <td align="left">
                                                        <%# Container.DataItem("BagNo")%>
                                                        <input type="hidden" id="hidBagNo" runat="server" value='<%# Container.DataItem("BagNo")%>' />
                                                    </td>
                                                    <td align="left">
                                                        <%# Container.DataItem("ComponentName")%>
                                                        <input type="hidden" id="hidComponentName" runat="server" value='<%# Container.DataItem("ComponentName")%>' />
                                                        <input type="hidden" id="hidComponentCode" runat="server" value='<%# Container.DataItem("ComponentCode")%>' />
                                                    </td>
                                                    <td align="left" class="thtdEC">
                                                        <asp:ImageButton ID="imgView" Style="padding: 0px" CssClass="NewButton"
                                                            ImageUrl="../Img/view.png" runat="server" ToolTip="Show Components" CommandName="ViewComponents"
                                                            CommandArgument='<%# Container.DataItem("BagNo")%>' />
                                                    </td>
                                                    <td align="left">
                                                        <%# Format(Container.DataItem("StockedDate"), "dd/MM/yyyy hh:mm tt")%>
                                                        <input type="hidden" id="hidStockedDate" runat="server" value='<%# Container.DataItem("StockedDate")%>' />
                                                    </td>
                                                    <td align="left">
                                                        <%# Format(Container.DataItem("ExpiryDate"), "dd/MM/yyyy hh:mm tt")%>
                                                        <input type="hidden" id="hidExpiryDate" runat="server" value='<%# Container.DataItem("ExpiryDate")%>' />
                                                    </td>
                                                    <td align="left" style="white-space: normal;">
                                                        <%# Container.DataItem("BagStatus")%>
                                                    </td>
                                                    <td align="left" style="white-space : normal;">
                                                        <%# Container.DataItem("Remarks")%>
                                                    </td>
                                                    <td id="hidtd1" style="" align="left" class='<%# If(DRPbagStatus.SelectedValue = "Discarded Items", "", "hideclass")%>'>
                                                        <%# Container.DataItem("DiscardDate")%>
                                                    </td>
                                                    <td id="hidtd2" align="left" class='<%# If(DRPbagStatus.SelectedValue = "Discarded Items", "", "hideclass")%>'>
                                                        <%# Container.DataItem("DiscardBy")%>
                                                    </td>
                                                </tr>
                                            </ItemTemplate>
                                            <FooterTemplate>
                                                </table>
                                            </FooterTemplate>
                                        </asp:Repeater>
                                    </div>

                                    <div id="divNoData" runat="server" visible="false" style="">
                                    <table style="width: 100%; height: 20%; font: bold 14px Arial;">
                                        <tr align="center">
                                            <td>
                                                <asp:Label ID="LBLnodata" Visible="false" ForeColor="Red"
                                                    Text="No data exists as per activated search" Style="font-weight: bold;" runat="server"></asp:Label>
                                                <asp:GridView ID="grdBagStatus" runat="server" CssClass="CommonTable dataTable grdPatient"
                                                    BorderStyle="None" CellSpacing="0" CellPadding="4" AllowPaging="False" AutoGenerateColumns="False"
                                                    PageSize="10" GridLines="None" Width="100%">
                                                    <RowStyle Height="25px" />
                                                    <AlternatingRowStyle Height="20px" />
                                                    <HeaderStyle Height="47px" />
                                                    <Columns>
                                                        <asp:BoundField DataField="SlNo" HeaderText="Sl#">
                                                            <HeaderStyle HorizontalAlign="Left" />
                                                            <ItemStyle HorizontalAlign="Left" />
                                                        </asp:BoundField>
                                                        <asp:BoundField DataField="BagNo" HeaderText="Bag No">
                                                            <HeaderStyle HorizontalAlign="Left" />
                                                            <ItemStyle HorizontalAlign="Left" />
                                                        </asp:BoundField>
                                                        <asp:BoundField DataField="ComponentName" HeaderText="Component Name">
                                                            <HeaderStyle HorizontalAlign="Left" />
                                                            <ItemStyle HorizontalAlign="Left" />
                                                        </asp:BoundField>
                                                        <asp:BoundField DataField="StockedDate" HeaderText="Stock Date">
                                                            <HeaderStyle HorizontalAlign="Left" />
                                                            <ItemStyle HorizontalAlign="Left" />
                                                        </asp:BoundField>
                                                        <asp:BoundField DataField="ExpiryDate" HeaderText="Expiry Date">
                                                            <HeaderStyle HorizontalAlign="Left" />
                                                            <ItemStyle HorizontalAlign="Left" />
                                                        </asp:BoundField>
                                                        <asp:BoundField DataField="BagStatus" HeaderText="Bag Status">
                                                            <HeaderStyle HorizontalAlign="Left" />
                                                            <ItemStyle HorizontalAlign="Left" />
                                                        </asp:BoundField>
                                                        <asp:BoundField DataField="REMARKS" HeaderText="Remarks">
                                                            <HeaderStyle HorizontalAlign="Left" />
                                                            <ItemStyle HorizontalAlign="Left" />
                                                        </asp:BoundField>
                                                    </Columns>
                                                </asp:GridView>
                                                </td>
                                            </tr>
                                        </table>
                                    </div>
                            </td>
                        </tr>
                    </table>
                            <input id="btnRegistration" type="button" value="Save" class="NewButton" style="height: 35px; width: 50px; display: none;" runat="server" />
                            <input id="btnRegClose" type="button" title="Click to close" accesskey="O" class="NewButton"
                                    value="Close [Alt+O]" style="height: 35px; width: 90px; float: right; margin-left: 10px"
                                    tabindex="23" runat="server" />
                            <input id="btnExport" type="button" title="Click to export to excel" class="NewButton"
                                    value="Export" style="height: 35px; width: 90px; float: right; margin-left: 10px"
                                    onclick="$('#<%=btnExportToExcel.ClientID %>').click();" />

                        </div>
                        <input id="hiddivcontent" runat="server" type="hidden" />

                        <asp:Button ID="btnExportToExcel" Style="display: none;"
                    runat="server" Text="Clear" />
                    </ContentTemplate>
            <Triggers>
                <asp:PostBackTrigger ControlID="btnExportToExcel" />
            </Triggers>
        </asp:UpdatePanel>
            </div>
        </div>
                        <div id="divComponents" title="Whole Blood Bag Seperated Components" style="display: none; max-height: 150px !important; overflow: auto;">
                            <asp:Literal ID="ltrl1" runat="server"></asp:Literal>
                        </div>
        <input id="btnCloseImgUpload" type="submit" class="NewButton" runat="server" value="Back"
            style="display: none; right: 3%; position: absolute; margin-top: 6px" />
    <iframe id="divPhotoCapture" style="padding: 0px 0px 0px 0px; display: none;"></iframe>
    </form>
</body>
</html>
