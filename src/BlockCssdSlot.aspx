<%@ Page Language="C#" AutoEventWireup="false" CodeBehind="BlockCssdSlot.aspx.vb" Inherits="CSSD_BlockCssdSlot" %>
<!DOCTYPE html>
<html>
<head>
    <title>Block Slot</title>
    <script src="/node_modules/jquery/dist/jquery.min.js"></script>
</head>
<body>
    <!-- before the form, so that a message's script in the form finds it on the first load too -->
    <div id="divMessage" runat="server" style="display: none"></div>
    <form id="NewAppointment" runat="server">
        <asp:ScriptManager ID="ScriptManager2" runat="server" />
        <asp:UpdateProgress ID="divLoadMessage" runat="server">
            <ProgressTemplate>Please wait...</ProgressTemplate>
        </asp:UpdateProgress>
        <div id="AppContentDiv" runat="server">
            <asp:UpdatePanel ID="UpdatePanel2" runat="server">
                <ContentTemplate>
                    <p>Machine: <span id="lblAppDocName" runat="server"></span>
                        <input type="hidden" id="HidEQTypeCode" runat="server" /></p>
                    <p>Date: <span id="lblAppDate" runat="server"></span></p>
                    <p>From: <span id="lblAppStartTime" runat="server"></span>
                        To: <asp:DropDownList ID="cmbSlotTimeTo" runat="server" AutoPostBack="true" /></p>
                    <p>Duration: <span id="lblAppDuration" runat="server"></span></p>
                </ContentTemplate>
            </asp:UpdatePanel>
        </div>
        <asp:UpdatePanel ID="UpdatePanel3" runat="server">
            <ContentTemplate>
                <div id="AppRightBlockDiv" runat="server">
                    <p>Reason:<br /><textarea id="txtRemarks" runat="server" rows="3" cols="40"></textarea></p>
                    <input type="hidden" id="txtAE" runat="server" />
                    <input type="hidden" id="txtAPBLK_NO" runat="server" />
                    <input type="button" id="btnSaveAppointment" runat="server" />
                    <input type="button" id="btnCloseAppointment" runat="server" value="Close" onclick="window.parent.$('#AppointmentDiv').dialog('close');" />
                </div>
            </ContentTemplate>
        </asp:UpdatePanel>
    </form>
</body>
</html>
