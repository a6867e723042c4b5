<%@ Page Language="VB" AutoEventWireup="false" Inherits="BlockRadioAppointment" CodeBehind="BlockRadioAppointment.aspx.vb" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head>
    <title>New Patient Block Appointment</title>

    <link href="../Theme/WorkspaceContent.css" rel="stylesheet" />
    <link rel="stylesheet" type="text/css" href="/Scripts/jQuery/css/jquery-ui-1.8.4.custom.css" />

    <script src="/Scripts/jQuery/js/jquery-1.7.1.min.js" type="text/javascript"></script>

    <script type="text/javascript" src="/Scripts/jQuery/js/jquery-ui-1.8.16.custom.min.js"></script>

    <link href="../Theme/culture.css" rel="stylesheet" />

    <script language="javascript" type="text/javascript" src="../ScriptsOld/Common.js"></script>

    <script language="javascript" type="text/javascript" src="../ScriptsOld/json2.js"></script>

    <script language="javascript" type="text/javascript" src="../Scripts/Radiology/BlockRadioAppointment.js"></script>

</head>
<body>
    <div>
    <form id="NewAppointment" name="NewAppointment" runat="server">
        <asp:ScriptManager runat="server" ID="ScriptManager2" />
        <div id="AppLeftBlockDiv">
            <asp:UpdateProgress runat="server" ID="divLoadMessage">
                <ProgressTemplate>
                    <div class="divNormalMessage">
                        Processing.. Please Wait...</div>
                </ProgressTemplate>
            </asp:UpdateProgress>
            <div id="divMessage" runat="server" class="divNormalMessage" style="display: none">
            </div>
            <asp:UpdatePanel runat="server" ID="UpdatePanel2">
                <ContentTemplate>
                    <div id="AppContentDiv" runat="server">
                        <h1 class="AppDetailsTitle">
                            Block Details
                        </h1>
                        Remarks
                        <textarea id="txtRemarks" runat="server" rows="4" maxlength="100" class="AppSearchText"
                            style="width: 100%" placeholder="" />

                        <input id="txtAE" runat="server" type="hidden" />
                         <input id="txtAPBLK_NO" runat="server" type="hidden" />

                        <button runat="server" type="button" id="btnSaveAppointment" class="NewButton" style="float: none">
                            Block Slot</button>

                    </div>
                </ContentTemplate>
            </asp:UpdatePanel>
        </div>
        <div id="AppRightBlockDiv" runat="server" style="display: block">
      
            <asp:UpdatePanel runat="server" ID="UpdatePanel3"> 
                <ContentTemplate>
                    <h1 class="AppStatus">
                        Block Details</h1>
                    <h1 class="Label">
                        Blocked on</h1>
                    <h1 id="lblAppDate" runat="server" class="SmallValues">
                        18 Feb 2013</h1>
                    <h1 class="Label">
                        Start on
                    </h1>
                    <h1 id="lblAppStartTime" runat="server" class="SmallValues">
                        09:30</h1>
                    <h1 class="Label">
                        End at</h1>
                    <asp:DropDownList runat="server" ID="cmbSlotTimeTo" Style="margin-left: 10px; margin-top: 1px; color:black; font-weight: bold" name="cmbSlotTimeTo" size="1" AutoPostBack="True">
                    </asp:DropDownList>
                    <h1 class="Label">
                        Slot Duration</h1>
                    <h1 id="lblAppDuration" runat="server" class="SmallValues">
                        (15 Mintues)</h1>
                    <h1 class="Label">
                        Blocked for</h1>
                    <h1 id="lblAppDocName" runat="server" class="SmallValues">
                        Dr. Doctor Name</h1>
                    <input id="HidEQTypeCode" runat="server" type="hidden" />
                    
                </ContentTemplate>
            </asp:UpdatePanel>
        </div>
    </form>
    </div>
</body>
</html>
