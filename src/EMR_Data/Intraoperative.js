// The anaesthetic machine readings of the registration and encounter, oldest first.
function GetIntraoperativeAnaestheticMachineFlowsheetList(RegId, EncId) {
    return CallAnaesthesiaData('GetIntraoperativeAnaestheticMachineFlowsheetList', { RegId: RegId, EncId: EncId });
}
