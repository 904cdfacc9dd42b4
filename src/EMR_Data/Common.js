// Calls a method of the anaesthesia web service synchronously; an array answer gets the Count that callers read.
function CallAnaesthesiaData(method, data) {
    var xhr = new XMLHttpRequest();
    xhr.open('POST', '../EMR_Data/AnaesthesiaData.asmx/' + method, false);
    xhr.setRequestHeader('Content-Type', 'application/json; charset=utf-8');
    xhr.send(JSON.stringify(data));
    if (xhr.status != 200) return null;
    var result = JSON.parse(xhr.responseText).d;
    if (result instanceof Array) result.Count = result.length;
    return result;
}

// The in-patient's ward registration, null for an unknown IpNo.
function GetAnaesWardRegDetails(IpNo) {
    return CallAnaesthesiaData('GetAnaesWardRegDetails', { IpNo: IpNo });
}

// Puts a banner of the registration at the top of the element, before what the server put there.
function BindToPatientInfoBanner(reg, element, patientType) {
    var banner = document.createElement('div');
    banner.className = 'PatientInfoBanner';
    banner.textContent = patientType + ': ' + reg.PatientName + ' (' + reg.PT_NO + ') | IP No: ' + reg.IpNo + ' | Ward: ' + reg.Ward +
        ' | Bed: ' + reg.Bed + ' | Doctor: ' + reg.DoctorName + ' | Admitted: ' + reg.RegDate;
    element.insertBefore(banner, element.firstChild);
}
