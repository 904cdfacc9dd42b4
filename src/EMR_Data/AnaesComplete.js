// The anaesthesia records of the in-patient's registration, newest first.
function GetAnaesInPatientRecord(IpNo) {
    return CallAnaesthesiaData('GetAnaesInPatientRecord', { IpNo: IpNo });
}
