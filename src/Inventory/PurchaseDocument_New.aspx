<%@ Page Language="C#" AutoEventWireup="false" Inherits="Inventory_PurchaseDocument_New" %>
<%@ Register Src="~/UserControl/Menu.ascx" TagPrefix="uc" TagName="Menu" %>
<%@ Register Src="~/UserControl/Footer.ascx" TagPrefix="uc" TagName="Footer" %>
<!DOCTYPE html>
<html>
<head runat="server">
    <meta charset="utf-8" />
    <title>Purchase Order</title>
    <style>
        body { font-family: sans-serif; font-size: 13px; margin: 10px; }
        table.header td { padding: 3px 8px 3px 0; }
        table.items { border-collapse: collapse; width: 100%; margin-top: 10px; }
        table.items th, table.items td { border: 1px solid #ccc; padding: 3px; }
        table.items th { background: #e8eef7; }
        tr.row0 { background: #f7f7f7; }
        .buttons button { margin: 2px; }
        .r { text-align: right; }
        td.supplier:empty { display: none; }
    </style>
</head>
<body>
    <form id="form1" runat="server">
        <uc:Menu ID="menu" runat="server" />
        <h2><asp:Label ID="lt" runat="server" /> <asp:Label ID="lbDocumentName" runat="server" /></h2>
        <asp:HiddenField ID="hdfDocumentID" runat="server" />
        <asp:HiddenField ID="hdfDocumentShopID" runat="server" />
        <asp:HiddenField ID="hdfIndexList" runat="server" />
        <asp:HiddenField ID="hdfMaterialID" runat="server" />
        <asp:HiddenField ID="hdfMaterialUnitID" runat="server" />
        <asp:HiddenField ID="hdfDocDetailID" runat="server" />
        <asp:HiddenField ID="hfd_action_button" runat="server" />
        <div class="buttons">
            <button id="btnCreateDocument" runat="server" type="button"></button>
            <button id="btnCreateDocumentfromTemplate" runat="server" type="button"></button>
            <button id="btnEditDocumentfromTemplate" runat="server" type="button"></button>
            <button id="btnSeachDocument" runat="server" type="button"></button>
            <button id="btnSave" runat="server" type="button" validationgroup="save"></button>
            <button id="btnTemplate" runat="server" type="button" style="display:none"></button>
            <span id="approveBox" style="display:none">Staff code <input type="text" name="txtUser" autocomplete="off" />
                Password <input type="password" name="txtPass" autocomplete="off" /></span>
            <button id="btnAppove" runat="server" type="button" onclick="var b=document.getElementById('approveBox');if(b.style.display=='none'){b.style.display='';document.getElementsByName('txtUser')[0].focus();return false;}"></button>
            <button id="btnCancelDocment" runat="server" type="button"></button>
            <button id="btnPreview" runat="server" type="button" style="display:none"></button>
            <button id="btnPrint" runat="server" type="button"></button>
            <button id="btnReload" runat="server">Reload</button>
            <button id="btnSendPoToSPA" runat="server" type="button"></button>
        </div>
        <table class="header">
            <tr>
                <td><asp:Label ID="lb1" runat="server" /></td>
                <td><asp:Label ID="lbDocumentStatus" runat="server" /></td>
                <td><asp:Label ID="lb2" runat="server" /></td>
                <td><asp:Label ID="lbDocumentNumber" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb3" runat="server" /></td>
                <td><asp:DropDownList ID="ddlInv" runat="server" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator3" runat="server" ControlToValidate="ddlInv" ValidationGroup="save" Text="*" ForeColor="Red" />
                    <asp:DropDownList ID="ddlAccountData" runat="server" /></td>
                <td><asp:Label ID="lb4" runat="server" /></td>
                <td><asp:DropDownList ID="RdoDocs_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDocs_DdlYear" runat="server" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb7" runat="server" /></td>
                <td><asp:DropDownList ID="ddlVendorGroup" runat="server" AutoPostBack="true" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="ddlVendorGroup" InitialValue="0" ValidationGroup="save" Text="*" ForeColor="Red" /></td>
                <td><asp:Label ID="lb8" runat="server" /></td>
                <td><asp:DropDownList ID="ddlVendor" runat="server" AutoPostBack="true" />
                    <asp:Button ID="btnSearchVendor" runat="server" Text="..." CausesValidation="false" />
                    <asp:RequiredFieldValidator ID="RequiredFieldValidator2" runat="server" ControlToValidate="ddlVendor" InitialValue="0" ValidationGroup="save" Text="*" ForeColor="Red" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb5" runat="server" /></td>
                <td><asp:TextBox ID="txtInvoice" runat="server" /></td>
                <td><asp:Label ID="lb9" runat="server" /></td>
                <td><asp:DropDownList ID="ddlTermOfPayment" runat="server"><asp:ListItem Value="0">Cash</asp:ListItem><asp:ListItem Value="1">Credit</asp:ListItem></asp:DropDownList>
                    <asp:TextBox ID="txtDay" runat="server" Width="40" /> <asp:Label ID="lbDay" runat="server" Text="days" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="lb6" runat="server" /></td>
                <td><asp:TextBox ID="txtNote" runat="server" /></td>
                <td><asp:Label ID="lb10" runat="server" /></td>
                <td><asp:DropDownList ID="RdoDues_DdlDay" runat="server" />
                    <asp:DropDownList ID="RdoDues_DdlMonth" runat="server" />
                    <asp:DropDownList ID="RdoDues_DdlYear" runat="server" />
                    <asp:DropDownList ID="ddlHourFromTime" runat="server"><asp:ListItem Value="0">00</asp:ListItem><asp:ListItem Value="1">01</asp:ListItem><asp:ListItem Value="2">02</asp:ListItem><asp:ListItem Value="3">03</asp:ListItem><asp:ListItem Value="4">04</asp:ListItem><asp:ListItem Value="5">05</asp:ListItem><asp:ListItem Value="6">06</asp:ListItem><asp:ListItem Value="7">07</asp:ListItem><asp:ListItem Value="8">08</asp:ListItem><asp:ListItem Value="9">09</asp:ListItem><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="11">11</asp:ListItem><asp:ListItem Value="12">12</asp:ListItem><asp:ListItem Value="13">13</asp:ListItem><asp:ListItem Value="14">14</asp:ListItem><asp:ListItem Value="15">15</asp:ListItem><asp:ListItem Value="16">16</asp:ListItem><asp:ListItem Value="17">17</asp:ListItem><asp:ListItem Value="18">18</asp:ListItem><asp:ListItem Value="19">19</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem><asp:ListItem Value="21">21</asp:ListItem><asp:ListItem Value="22">22</asp:ListItem><asp:ListItem Value="23">23</asp:ListItem></asp:DropDownList> :
                    <asp:DropDownList ID="ddlMinuteFromTime" runat="server"><asp:ListItem Value="0">00</asp:ListItem><asp:ListItem Value="1">01</asp:ListItem><asp:ListItem Value="2">02</asp:ListItem><asp:ListItem Value="3">03</asp:ListItem><asp:ListItem Value="4">04</asp:ListItem><asp:ListItem Value="5">05</asp:ListItem><asp:ListItem Value="6">06</asp:ListItem><asp:ListItem Value="7">07</asp:ListItem><asp:ListItem Value="8">08</asp:ListItem><asp:ListItem Value="9">09</asp:ListItem><asp:ListItem Value="10">10</asp:ListItem><asp:ListItem Value="11">11</asp:ListItem><asp:ListItem Value="12">12</asp:ListItem><asp:ListItem Value="13">13</asp:ListItem><asp:ListItem Value="14">14</asp:ListItem><asp:ListItem Value="15">15</asp:ListItem><asp:ListItem Value="16">16</asp:ListItem><asp:ListItem Value="17">17</asp:ListItem><asp:ListItem Value="18">18</asp:ListItem><asp:ListItem Value="19">19</asp:ListItem><asp:ListItem Value="20">20</asp:ListItem><asp:ListItem Value="21">21</asp:ListItem><asp:ListItem Value="22">22</asp:ListItem><asp:ListItem Value="23">23</asp:ListItem><asp:ListItem Value="24">24</asp:ListItem><asp:ListItem Value="25">25</asp:ListItem><asp:ListItem Value="26">26</asp:ListItem><asp:ListItem Value="27">27</asp:ListItem><asp:ListItem Value="28">28</asp:ListItem><asp:ListItem Value="29">29</asp:ListItem><asp:ListItem Value="30">30</asp:ListItem><asp:ListItem Value="31">31</asp:ListItem><asp:ListItem Value="32">32</asp:ListItem><asp:ListItem Value="33">33</asp:ListItem><asp:ListItem Value="34">34</asp:ListItem><asp:ListItem Value="35">35</asp:ListItem><asp:ListItem Value="36">36</asp:ListItem><asp:ListItem Value="37">37</asp:ListItem><asp:ListItem Value="38">38</asp:ListItem><asp:ListItem Value="39">39</asp:ListItem><asp:ListItem Value="40">40</asp:ListItem><asp:ListItem Value="41">41</asp:ListItem><asp:ListItem Value="42">42</asp:ListItem><asp:ListItem Value="43">43</asp:ListItem><asp:ListItem Value="44">44</asp:ListItem><asp:ListItem Value="45">45</asp:ListItem><asp:ListItem Value="46">46</asp:ListItem><asp:ListItem Value="47">47</asp:ListItem><asp:ListItem Value="48">48</asp:ListItem><asp:ListItem Value="49">49</asp:ListItem><asp:ListItem Value="50">50</asp:ListItem><asp:ListItem Value="51">51</asp:ListItem><asp:ListItem Value="52">52</asp:ListItem><asp:ListItem Value="53">53</asp:ListItem><asp:ListItem Value="54">54</asp:ListItem><asp:ListItem Value="55">55</asp:ListItem><asp:ListItem Value="56">56</asp:ListItem><asp:ListItem Value="57">57</asp:ListItem><asp:ListItem Value="58">58</asp:ListItem><asp:ListItem Value="59">59</asp:ListItem></asp:DropDownList></td>
            </tr>
        </table>
        <table class="items">
            <thead>
                <tr>
                    <th>#</th>
                    <th><span id="chk" runat="server"></span></th>
                    <th><asp:Label ID="lh1" runat="server" /></th>
                    <th id="tSupplierCode" runat="server"><asp:Label ID="lhSupplierCode" runat="server" /></th>
                    <th><asp:Label ID="lh2" runat="server" /></th>
                    <th><asp:Label ID="lh3" runat="server" /></th>
                    <th><asp:Label ID="lh5" runat="server" /></th>
                    <th><asp:Label ID="lh4" runat="server" /></th>
                    <th><asp:Label ID="lh6" runat="server" /></th>
                    <th><asp:Label ID="lh7" runat="server" /></th>
                    <th><asp:Label ID="lh8" runat="server" /></th>
                    <th></th>
                </tr>
            </thead>
            <tbody>
                <asp:Label ID="tr1" runat="server" />
                <tr id="trEdit" runat="server">
                    <td runat="server"><button id="btnDelete" runat="server" type="button"></button><button id="btnCancelMaterial" runat="server" type="button"></button></td>
                    <td runat="server"></td>
                    <td runat="server"><asp:TextBox ID="txtCode" runat="server" AutoPostBack="true" Width="80" /><button id="btnSearchMaterial" runat="server" type="button">...</button></td>
                    <td runat="server" class="supplier"><asp:Label ID="lbMaterialSupplier" runat="server" /></td>
                    <td runat="server"><asp:Label ID="lbMaterialName" runat="server" /></td>
                    <td runat="server"><asp:TextBox ID="txtAmount" runat="server" AutoPostBack="true" Width="70" /></td>
                    <td runat="server"><asp:DropDownList ID="ddlUnit" runat="server" AutoPostBack="true" /></td>
                    <td runat="server"><asp:TextBox ID="txtPricePerUnit" runat="server" AutoPostBack="true" Width="80" /></td>
                    <td runat="server"><asp:TextBox ID="txtDiscount" runat="server" AutoPostBack="true" Width="60" />
                        <asp:DropDownList ID="ddlDiscount" runat="server" AutoPostBack="true"><asp:ListItem Value="1">Amount</asp:ListItem><asp:ListItem Value="2">%</asp:ListItem></asp:DropDownList></td>
                    <td runat="server"><asp:DropDownList ID="ddlVAT" runat="server" AutoPostBack="true"><asp:ListItem Value="0">N</asp:ListItem><asp:ListItem Value="1">E</asp:ListItem><asp:ListItem Value="2">V</asp:ListItem></asp:DropDownList></td>
                    <td runat="server" class="r"><asp:Label ID="lbTotal" runat="server" /></td>
                    <td runat="server"><button id="btnSaveMaterial" runat="server" type="button"></button></td>
                </tr>
                <asp:Label ID="tr2" runat="server" />
            </tbody>
            <tr><td id="tdSubtotal" runat="server" colspan="9" class="r"><asp:Label ID="lf1" runat="server" /></td><td class="r"><asp:Label ID="lbSubTotal" runat="server" /></td><td></td></tr>
            <tr><td id="tdDiscount" runat="server" colspan="9" class="r"><asp:Label ID="lf2" runat="server" /></td><td class="r"><asp:Label ID="lbDiscount" runat="server" /></td><td></td></tr>
            <tr><td id="tdNetprice" runat="server" colspan="9" class="r"><asp:Label ID="lf3" runat="server" /></td><td class="r"><asp:Label ID="lbNetPrice" runat="server" /></td><td></td></tr>
            <tr><td id="tdTotalVAT" runat="server" colspan="9" class="r"><asp:Label ID="lf4" runat="server" /></td><td class="r"><asp:Label ID="lbTotalVAT" runat="server" /></td><td></td></tr>
            <tr><td id="tdGrandTotal" runat="server" colspan="9" class="r"><asp:Label ID="lf5" runat="server" /></td><td class="r"><asp:Label ID="lbGrandTotal" runat="server" /></td><td></td></tr>
            <asp:Label ID="ft" runat="server" />
        </table>
        <div id="responseText" runat="server"><asp:Label ID="msgResponse" runat="server" ForeColor="Red" /></div>
        <uc:Footer ID="Footer1" runat="server" />
    </form>
</body>
</html>
