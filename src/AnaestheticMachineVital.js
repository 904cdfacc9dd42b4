// The table, chart and live chart of the in-patient's anaesthetic machine readings, from the page's three page methods.
var vitalSignChart = null;

function CallPageMethod(method, paramData, done) {
    $.ajax({
        type: 'POST', url: 'AnaestheticMachineVitalSigns.aspx/' + method, contentType: 'application/json; charset=utf-8', dataType: 'json',
        data: JSON.stringify({ paramData: paramData }), success: function (result) { done(result.d); }
    });
}

// A day picked in the picker (d/m/Y) is sent as that day's start or end, in the server's dd/MM/yyyy hh:mm tt form.
function FilterDate(input, dayEnd) {
    var value = $.trim($(input).val());
    return /^\d\d\/\d\d\/\d{4}$/.test(value) ? value + (dayEnd ? ' 11:59 PM' : ' 12:00 AM') : value;
}

function LoadVitalSigns(IpNo) {
    var paramData = { IpNo: IpNo, FrmDate: FilterDate('#txtFrmDate', false), ToDate: FilterDate('#txtToDate', true) };
    CallPageMethod('PatientVitalSignTable', paramData, function (table) { $('#dvInvestigationResult').html(table); });
    CallPageMethod('PatientVitalSignChart', paramData, function (xml) {
        if (vitalSignChart != null) vitalSignChart.dispose();
        vitalSignChart = null;
        $('#dvVitalSignChart').empty();
        if (xml == '') return;
        vitalSignChart = new FusionCharts({ type: 'msline', renderAt: 'dvVitalSignChart', width: '100%', height: '400', dataFormat: 'xml', dataSource: xml });
        vitalSignChart.render();
    });
}

function AnaestheticMachineVitalSign(IpNo, type) {
    $('#dvInvSummary').append('<div id="dvVitalSignChart"></div><div id="dvRealTimeChart"></div>');
    LoadVitalSigns(IpNo);
    $('#txtFrmDate,#txtToDate').change(function () { LoadVitalSigns(IpNo); });

    var series = [$('#hdnTempLabel').val(), 'Pulse', 'BIS', 'SBP', 'DBP', 'SPO2'];
    var realTimeChart = new FusionCharts({
        type: 'realtimeline', renderAt: 'dvRealTimeChart', width: '100%', height: '350', dataFormat: 'json',
        dataSource: {
            chart: { caption: 'Real time', numDisplaySets: '20', showLegend: '1' }, categories: [{ category: [] }],
            dataset: series.map(function (name) { return { seriesname: name, data: [] }; })
        }
    });
    realTimeChart.render();
    var lastReading = '';
    setInterval(function () {
        CallPageMethod('RealTimePatientVitalSignChart', { IpNo: IpNo }, function (reading) {
            if (reading != '' && reading != lastReading) realTimeChart.feedData(reading);
            lastReading = reading;
        });
    }, parseInt($('#hdnRealTimeInterval').val()));
}
