<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="AnaestheticMachineVitalSigns.aspx.vb"
    Inherits="EMR_AnaestheticMachineVitalSigns" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title>Anaesthetic Machine Vital Signs</title>
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet" />
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <script src="../Theme1/Base.js" type="text/javascript"></script>
    <script src="../jqueryui/js/jquery-ui-1.10.0.custom.min.js" type="text/javascript"></script>
    <script src="../Scripts/JSON.js" type="text/javascript"></script>
    <script type="text/javascript" src="../ShiftMaster/js/jquery.ui.widget.min.js"></script>
    <script type="text/javascript" src="../ShiftMaster/js/jquery.ui.tabs.min.js"></script>
    <script type="text/javascript" src="../Scripts/Async/XMLHttpRequest.js"></script>
    <script type="text/javascript" src="../Scripts/Async/LoadXMLDoc.js"></script>
    <script type="text/javascript" src="../Scripts/Async/StateChangeOperationTypes.js"></script>
    <script src="../Scripts/jquery.datetimepicker.js" type="text/javascript"></script>
    <link href="../CSS/jquery.datetimepicker.css" rel="stylesheet" type="text/css" />
    <script src="../Scripts/FusionCharts/fusioncharts.js" type="text/javascript"></script>
    <script src="../Scripts/FusionCharts/fusioncharts.charts.js" type="text/javascript"></script>
    <script src="../Scripts/FusionCharts/fusioncharts.widgets.js" type="text/javascript"></script>
    <script type="text/javascript" src="../EMR_Data/AnaesePreAnalysisChart.js"></script>
    <script type="text/javascript" src="../EMR_Data/Common.js"></script>
    <script type="text/javascript" src="../EMR_Data/Intraoperative.js"></script>
    <script type="text/javascript" src="../EMR_Data/AnaesComplete.js"></script>
    <script src="../Scripts/FormatDate.js" type="text/javascript"></script>
    <script src="../Js/DeleteConfirmation.js"></script>
    <script type="text/javascript" src="AnaestheticMachineVital.js"></script>
    <script type="text/javascript">
        $(document).ready(function () {

            $("#txtToDate").datetimepicker({
                format: 'd/m/Y'
            });
            $("#txtToDate,#txtFrmDate").datetimepicker('setDate', (new Date()));
            jQuery('#txtFrmDate').datetimepicker({
                onShow: function (ct) {
                    this.setOptions({
                        maxDate: jQuery('#txtToDate').val() ? jQuery('#txtToDate').val() : false
                    })
                },
                timepicker: false,
                format: 'd/m/Y'
            });
            jQuery('#txtToDate').datetimepicker({
                onShow: function (ct) {

                    this.setOptions({
                        minDate: jQuery('#txtFrmDate').val() ? jQuery('#txtFrmDate').val() : false
                    })
                },
                timepicker: false,
                format: 'd/m/Y'
            });

            var IpNo = "<%= HttpUtility.JavaScriptStringEncode(Request("IpNo"))%>";
            var reg = GetAnaesWardRegDetails(IpNo);
            if (reg != null) {
                BindToPatientInfoBanner(reg, document.getElementById('divInfoBlock'), 'Inpatient');
            }



            //Intraop Variables
            var iIoId = 0;
            var AnesthId = 0;
            var EncId = 0;
            var OpNo = "";
            var RegId = 0;
            var Shift = "";

            var loader = 0;
            var anaesRecords = GetAnaesInPatientRecord(IpNo);

            if (anaesRecords != null && anaesRecords instanceof Array && anaesRecords.Count == 0) {
                loader++;

            } else {
                AnesthId = anaesRecords[0].Id;
                EncId = anaesRecords[0].OpNurseAssessment.EncounterId;
                OpNo = anaesRecords[0].OpNurseAssessment.OpNo;
                RegId = anaesRecords[0].RegistrationId;
                Shift = anaesRecords[0].OpNurseAssessment.Shift;

                var ioarr = GetIntraoperativeAnaestheticMachineFlowsheetList(RegId, EncId);
                if (ioarr instanceof Array) {
                    var io = ioarr[ioarr.Count - 1];
                    iIoId = io?.Id;
                    AnaestheticmachineArr = ioarr;
                    if (AnaestheticmachineArr.Count == 0) {
                        AnaestheticmachineArr = new Array();
                    }
                }
            }

            var xml = LoadXMLDoc("../xmlStore/AnaestheticMachineVitalSign.xml");
            if (xml != null) {
                var temperature = null;
                RealTimeInterval = xml.getElementsByTagName("RealtimeInterval")[0];
                if (RealTimeInterval != null) {
                    $("#hdnRealTimeInterval").val(RealTimeInterval.attributes.getNamedItem("Interval").nodeValue);
                }
                temperature = xml.getElementsByTagName("Temperature")[0];
                if (temperature != null) {
                    $("#hdnTempLabel").val(temperature.childNodes[0] != undefined ? temperature.childNodes[0].nodeValue : "");
                }


            }
            AnaestheticMachineVitalSign(IpNo, 'All');

        });
    </script>
</head>
<body>
    <form id="form1" runat="server">
    <div class="TitleDisplay">
        Vital Sign (Anaesthetic Machine)
    </div>
    <div id="SummaryDiv" style="box-sizing: border-box;width:100%;padding: 2px;">
        <div id="divInfoBlock" runat="server">
        </div>
        <div class="PatientRegistration">
        </div>
        <input id="hdnTempLabel" type="hidden" runat="server" />
                        <input id="hdnRealTimeInterval" type="hidden" runat="server" />
        <div id="divDateFilter" runat="server" style="float: right">
                            <table>
                                <tr>
                                    <td>
                                      Date From  <input id="txtFrmDate" type="text" runat="server" placeholder="From Date(dd/MM/yyyy)" />
                                    </td>
                                    <td>
                                       To <input id="txtToDate" type="text" runat="server" placeholder="To Date(dd/MM/yyyy)" />
                                    </td>
                                    
                                </tr>
                            </table>
                        </div>
        <table style="width: 100%;">
            <tr>
                <td style="width: 15%;vertical-align: top;" id="tdInvSummaryMenu">
                    <div id="dvInvSummaryMenu">
                    </div>
                </td>
                <td style="vertical-align: top;" id="tdInvSummary">
                    <div id="dvInvSummary">
                        <p>
                            Other Information</p>
                        <table class="Summary" border="1" width="50%">
                            <tr>
                                <td width="100%" id="tdInvestigationResult">
                                    <div id="dvInvestigationResult">
                                        <table cellspacing="0" border="1" id="otherInvestigationTable" style="width: 100%;
                                            border-collapse: collapse;">
                                            <thead>
                                                <tr id="otherInvestigationTableHeader">
                                                </tr>
                                            </thead>
                                            <tbody id="otherInvestigationTableBody">
                                            </tbody>
                                        </table>
                                    </div>
                                </td>
                            </tr>
                        </table>
                    </div>
                </td>
            </tr>
        </table>
    </div>
    </form>
</body>
</html>
