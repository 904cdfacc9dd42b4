Imports System.Text
Imports System.Web.HttpContext
Imports System.Web.Services
Imports System.Collections.Generic
Imports System.Reflection.MethodBase
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

''' <summary>
''' Serves a page showing vital signs recorded from an anaesthetic machine for one inpatient, plus
''' three web methods that the page's client script calls to fetch those readings. On first load it
''' fills a print header from an HTML template with patient, doctor and hospital details. It also
''' seeds a default ten-minute date window, a polling interval and a temperature caption into inputs
''' that the client reads. Each web method reads rows through
''' IPVitalSignsBLL.GetVitalSignsAnaestheticMachine for paramData("IpNo"). The rows are rendered as
''' an HTML table, as chart XML, or as a delimited string for live polling. Every method logs
''' exceptions through GenFunction.AddToLogFile and returns an empty or default result instead of
''' throwing.
''' </summary>
Public Class EMR_AnaestheticMachineVitalSigns
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Receives the filled print template built by PagePrintInfo; it is left untouched if building
    ''' fails.
    ''' </summary>
    Protected WithEvents divInfoBlock As System.Web.UI.HtmlControls.HtmlGenericControl
    ''' <summary>
    ''' Holds the temperature caption chosen from the hospital's default unit, for the client
    ''' script.
    ''' </summary>
    Protected WithEvents hdnTempLabel As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' Set to 2500 on first load and passed to the client unchanged.
    ''' </summary>
    Protected WithEvents hdnRealTimeInterval As System.Web.UI.HtmlControls.HtmlInputHidden
    ''' <summary>
    ''' This field and txtToDate hold the default window in dd/MM/yyyy hh:mm tt, the same pattern
    ''' the web methods use to parse FrmDate and ToDate.
    ''' </summary>
    Protected WithEvents txtFrmDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents txtToDate As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents divDateFilter As System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Loads html/AnaestheticMachineVitalSignsPrint.html from the site root and fills its bracketed
    ''' placeholders. PatientDetails supplies patient and doctor data, and then
    ''' GenFunction.HospitalInformation supplies hospital data. The result goes into divInfoBlock. A
    ''' missing file or any other failure is only logged.
    ''' </summary>
    Private Sub PagePrintInfo()
        Dim _FileData As String = ""
        Dim objGen As New GenFunction
        Try
            Dim _StrmReader As IO.StreamReader
            Dim _FileInfo As IO.FileInfo
            Dim _filepath As String = Server.MapPath("~") + "\html\"
            _FileInfo = New IO.FileInfo(_filepath + "AnaestheticMachineVitalSignsPrint.html")
            _StrmReader = _FileInfo.OpenText()
            ' The template is decoded before substitution, so the values inserted afterwards keep
            ' their HTML encoding in the final markup.
            _FileData = Server.HtmlDecode(_StrmReader.ReadToEnd())
            _StrmReader.Close()
            ' _FileData is edited by reference, and the Boolean result is ignored. A lookup that
            ' fails partway still lets the partly filled template reach the hospital step and
            ' divInfoBlock.
            PatientDetails(_FileData)
            objGen.HospitalInformation(_FileData, "")
            divInfoBlock.InnerHtml = _FileData
        Catch ex As Exception
            objGen.AddToLogFile("Method : " + GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces patient placeholders using the first row returned for the PT_NO request value.
    ''' Replaces doctor placeholders using the doctor matching DoCode. Returns True when both steps
    ''' finish and False after logging an exception. Because _FileData is ByRef, replacements made
    ''' before an exception remain in it.
    ''' </summary>
    Private Function PatientDetails(ByRef _FileData As String) As Boolean
        Dim objPatientBLL As New PatientBLL
        Dim dtPatient As New DataTable
        Dim strDOB As String

        Dim objCriteria As New Criteria
        Dim objDoctorDto As New DoctorDto
        Dim objDoctorBLL As New DoctorBLL
        Dim objGen As New GenFunction

        Try
            ' Request(...) reads query string, form, cookie or server variable, whichever has the
            ' key first.
            dtPatient = objPatientBLL.GetPatientById(Request("PT_NO"), "", "", "", "")
            ' With no patient row, every patient placeholder stays as literal bracketed text, but
            ' the doctor section below still runs.
            If dtPatient.Rows.Count > 0 Then
                _FileData = _FileData.Replace("[PatientID]", Server.HtmlEncode(dtPatient.Rows(0)("PT_NO")))
                ' The title loses its dots, is joined to the name with a dot and space, and then
                ' proper-cased. For example, title "MR." and name "john smith" become "Mr. John
                ' Smith".
                _FileData = _FileData.Replace("[PatientName]", Server.HtmlEncode(StrConv(CStr(dtPatient.Rows(0)("PTC_TITLE").ToString().Replace(".", "") + ". " & dtPatient.Rows(0)("PTC_PTNAME")), VbStrConv.ProperCase)))
                ' The comma is inserted only when both address lines are non-null; otherwise the
                ' lines are joined directly, a null line contributing an empty string through
                ' ToString.
                If Not IsDBNull(dtPatient.Rows(0)("PTC_LOADD1")) And Not IsDBNull(dtPatient.Rows(0)("PTC_LOADD2")) Then
                    _FileData = _FileData.Replace("[Address1]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_LOADD1").ToString() + "," + dtPatient.Rows(0)("PTC_LOADD2").ToString()))
                Else
                    _FileData = _FileData.Replace("[Address1]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_LOADD1").ToString() + dtPatient.Rows(0)("PTC_LOADD2").ToString()))
                End If
                ' Same rule as the first address pair, applied to the third and fourth lines.
                If Not IsDBNull(dtPatient.Rows(0)("PTC_LOADD3")) And Not IsDBNull(dtPatient.Rows(0)("PTC_LOADD4")) Then
                    _FileData = _FileData.Replace("[Address2]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_LOADD3").ToString() + "," + dtPatient.Rows(0)("PTC_LOADD4").ToString()))
                Else
                    _FileData = _FileData.Replace("[Address2]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_LOADD3").ToString() + dtPatient.Rows(0)("PTC_LOADD4").ToString()))
                End If
                ' GetGender returns plain words, so no encoding is applied; a null PTC_SEX makes
                ' CStr throw, which ends in the catch with the later placeholders unreplaced.
                _FileData = _FileData.Replace("[Sex]", GetGender(CStr(dtPatient.Rows(0)("PTC_SEX"))))
                _FileData = _FileData.Replace("[Age]", Server.HtmlEncode(dtPatient.Rows(0)("PtAge").ToString()))

                ' Dates use dd/MM/yyyy with the invariant culture, so the output is the same
                ' whatever the server locale; a null date prints as an empty string.
                If IsDBNull(dtPatient.Rows(0)("PTD_DOB")) Then
                    strDOB = ""
                Else
                    strDOB = CDate(dtPatient.Rows(0)("PTD_DOB")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)
                End If
                _FileData = _FileData.Replace("[DOB]", strDOB)
                _FileData = _FileData.Replace("[Home]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_LOPHONE").ToString()))
                _FileData = _FileData.Replace("[Work]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_OFPHONE").ToString()))
                _FileData = _FileData.Replace("[Email]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_EMAIL").ToString()))
                _FileData = _FileData.Replace("[Mobile]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_MOBILE").ToString()))
                _FileData = _FileData.Replace("[Occupation]", Server.HtmlEncode(dtPatient.Rows(0)("Occupation").ToString()))
                _FileData = _FileData.Replace("[MStatus]", Server.HtmlEncode(dtPatient.Rows(0)("MarritalStatus").ToString()))
                _FileData = _FileData.Replace("[Religion]", Server.HtmlEncode(dtPatient.Rows(0)("Religion").ToString()))
                _FileData = _FileData.Replace("[Nationality]", Server.HtmlEncode(dtPatient.Rows(0)("PTC_Nationality").ToString()))
                _FileData = _FileData.Replace("[NextKin]", Server.HtmlEncode(dtPatient.Rows(0)("NextOfKin").ToString()))
                ' The relation gets a leading comma only when a kin name is present too. For
                ' example, a name and "Wife" render as "name, Wife" if the template places
                ' [Relation] right after [NextKin]; a relation with no name prints bare.
                If dtPatient.Rows(0)("NextOfKin").ToString() <> "" And dtPatient.Rows(0)("KinRelation").ToString() <> "" Then
                    _FileData = _FileData.Replace("[Relation]", Server.HtmlEncode(", " + dtPatient.Rows(0)("KinRelation").ToString()))
                Else
                    _FileData = _FileData.Replace("[Relation]", Server.HtmlEncode(dtPatient.Rows(0)("KinRelation").ToString()))
                End If
                ' Replace matches exactly and case-sensitively, so this token must appear in the
                ' template exactly as written here.
                _FileData = _FileData.Replace("[SourceOfInromation]", Server.HtmlEncode(dtPatient.Rows(0)("SourceOfInformation").ToString()))
                ' Registration date follows the same null and format rule as DOB, written inline
                ' with If.
                _FileData = _FileData.Replace("[RegDate]", If(IsDBNull(dtPatient.Rows(0)("PTD_DATE")), "", CDate(dtPatient.Rows(0)("PTD_DATE")).ToString("dd/MM/yyyy", System.Globalization.CultureInfo.InvariantCulture)))
                ' Print time is the server clock in 12-hour form, e.g. 14:05:09 prints as 02:05:09
                ' PM.
                _FileData = _FileData.Replace("[PrintDate]", Date.Now.ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture))
                ' The signed-in user's name is taken from session and proper-cased before
                ' encoding.
                _FileData = _FileData.Replace("[UserName]", Server.HtmlEncode(StrConv(CStr(Session("UserName")), VbStrConv.ProperCase)))
            End If

            'get Doctor name
            If Len(Request("DoCode")) > 0 Then
                ' Runs only when DoCode has at least one character; otherwise the doctor
                ' placeholders remain in the template.
                objCriteria.Add("DoCode", "=", Request("DoCode"), "")
                ' Only the first doctor returned for the DoCode criterion is used.
                objDoctorDto = objDoctorBLL.Retrieve(objCriteria)(0)
                _FileData = _FileData.Replace("[DoctorName]", Server.HtmlEncode(objDoctorDto.DocName.ToString()))
                _FileData = _FileData.Replace("[DocQualification]", Server.HtmlEncode(objDoctorDto.DocQualification.ToString()))
                _FileData = _FileData.Replace("[Speciality]", Server.HtmlEncode(objDoctorDto.Speciality.ToString()))
                ' The department gets a fixed prefix and proper casing, e.g. "CARDIOLOGY" becomes
                ' "Department of Cardiology".
                _FileData = _FileData.Replace("[Department]", Server.HtmlEncode("Department of " + StrConv(objDoctorDto.DepartmentName.ToString(), VbStrConv.ProperCase)))
            End If
            Return True
        Catch ex As Exception
            objGen.AddToLogFile("Method : " + GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function 'Private Function PatientDetails(ByRef _FileData As String) As Boolean

    ''' <summary>
    ''' Works only on the first request; postbacks keep whatever values the browser sends back for
    ''' these inputs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim objGen As New GenFunction
        Try
            If Not IsPostBack Then
                PagePrintInfo()
                ' Default window is the last ten minutes, e.g. at 03:20 PM the fields read 03:10
                ' PM to 03:20 PM on today's date, written with the invariant culture.
                txtFrmDate.Value = Date.Now.AddMinutes(-10).ToString("dd/MM/yyyy hh:mm tt", System.Globalization.CultureInfo.InvariantCulture)
                txtToDate.Value = Date.Now.ToString("dd/MM/yyyy hh:mm tt", System.Globalization.CultureInfo.InvariantCulture)
                ' The integer is converted to the string "2500" on assignment.
                hdnRealTimeInterval.Value = 2500
                Dim objSettingsBLL As New SettingsBLL
                Dim hostSettingsDto As New HospitalSettingsDto
                hostSettingsDto = objSettingsBLL.GetHospitalSettings()
                ' Only an exact "C" selects Celsius; any other value is labelled Fahrenheit,
                ' matching the test the chart methods use to pick a column.
                If hostSettingsDto.DefaultUnitOfTemp = "C" Then
                    hdnTempLabel.Value = "Temperature(C)"
                Else
                    hdnTempLabel.Value = "Temperature(F)"
                End If
            End If
        Catch ex As Exception
            objGen.AddToLogFile("Method : " + GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

    ''' <summary>
    ''' Page method returning an HTML table of readings for IpNo between FrmDate and ToDate.
    ''' paramData must hold all three keys: a missing key throws, which is logged and gives an empty
    ''' string. The final False argument differs from the True that RealTimePatientVitalSignChart
    ''' passes with no dates.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function PatientVitalSignTable(ByVal paramData As Dictionary(Of String, String)) As String
        Dim sbTableData As New StringBuilder
        Dim objIPVitalSignsBLL As New IPVitalSignsBLL
        Dim dtVitalSigns As New DataTable
        Dim objGen As New GenFunction
        Try
            Dim FromDate As DateTime
            Dim ToDate As DateTime
            ' A blank or whitespace-only date is replaced by Nothing, and a filled one is parsed
            ' in the pattern Page_Load writes.
            If Not String.IsNullOrEmpty(paramData("FrmDate").Trim()) Then
                objGen.ConvertToDate(paramData("FrmDate").Trim(), FromDate, "dd/MM/yyyy hh:mm tt")
            Else
                ' Nothing for a DateTime is 01/01/0001 00:00, which is the value
                ' GetVitalSignsAnaestheticMachine receives for an empty bound.
                FromDate = Nothing
            End If
            If Not String.IsNullOrEmpty(paramData("ToDate").Trim()) Then
                objGen.ConvertToDate(paramData("ToDate").Trim(), ToDate, "dd/MM/yyyy hh:mm tt")
            Else
                ToDate = Nothing
            End If
            dtVitalSigns = objIPVitalSignsBLL.GetVitalSignsAnaestheticMachine(paramData("IpNo"), FromDate, ToDate, False)
            ' The header has seven columns; the empty-result row below spans the same seven.
            sbTableData.AppendLine("<table class='CommonTable' style='width:100%;padding-left:0px;padding-right:0px' cellspacing='0' cellpadding='6'>")
            sbTableData.AppendLine("<tr>")
            sbTableData.AppendLine("<th>Sl#</th>")
            sbTableData.AppendLine("<th>Date & Time</th>")
            sbTableData.AppendLine("<th>BP(mm Hg)</th>")
            sbTableData.AppendLine("<th>Pulse(/min)</th>")
            sbTableData.AppendLine("<th>SPO2(%)</th>")
            sbTableData.AppendLine("<th >Temp(<sup>o</sup>C/<sup>o</sup>F)</th>")
            sbTableData.AppendLine("<th>BIS</th>")
            sbTableData.AppendLine("</tr>")
            ' Serial numbers start at 1 and count rows in the order the query returns them.
            If (dtVitalSigns.Rows.Count > 0) Then
                Dim dtReaded As DateTime
                Dim slNo As Integer = 1
                For Each dRow As DataRow In dtVitalSigns.Rows
                    ' Cleared before each parse so ConvertToDate never starts from an earlier
                    ' row's time.
                    dtReaded = Nothing
                    sbTableData.AppendLine("<tr>")
                    sbTableData.AppendLine("<td>" & slNo & "</td>")
                    objGen.ConvertToDate(dRow("VitalsReadDate"), dtReaded, "dd/MM/yyyy hh:mm:ss tt")
                    ' This ToString uses the server's current culture for the separators and AM/PM
                    ' marker, unlike the invariant culture used in Page_Load.
                    sbTableData.AppendLine("<td>" + dtReaded.ToString("dd/MM/yyyy hh:mm:ss tt") + "</td>")
                    ' Blood pressure is shown as systolic-diastolic, e.g. 120 and 80 give 120-80.
                    sbTableData.AppendLine("<td>" & dRow("SBP") & "-" & dRow("DBP") & "</td>")
                    sbTableData.AppendLine("<td>" & dRow("Pulse") & "</td>")
                    sbTableData.AppendLine("<td>" & dRow("SPO2") & "</td>")
                    ' AndAlso keeps a DBNull from being compared with 0. A Celsius value of
                    ' exactly 0 prints the Fahrenheit part as a literal 0. Otherwise both columns
                    ' show, e.g. 37 and 98.6 give 37°C - 98.6°F.
                    If Not IsDBNull(dRow("Temperature")) AndAlso dRow("Temperature") = 0 Then
                        sbTableData.AppendLine("<td>" & dRow("Temperature") & "<sup>o</sup>C - 0<sup>o</sup>F</td>")
                    Else
                        sbTableData.AppendLine("<td>" & dRow("Temperature") & "<sup>o</sup>C - " & dRow("FarenHeat") & "<sup>o</sup>F</td>")
                    End If
                    sbTableData.AppendLine("<td>" & dRow("Bis") & "</td>")
                    sbTableData.AppendLine("</tr>")
                    slNo = slNo + 1
                Next
            Else
                ' With no rows, the table still has its header and a single message row across all
                ' seven columns.
                sbTableData.AppendLine("<tr><td colspan='7' style='text-align:center'><span style='color:red'>No data to display</span></td></tr>")
            End If
            sbTableData.AppendLine("</table>")
            Return sbTableData.ToString()
        Catch ex As Exception
            ' On any failure the client receives an empty string rather than a partial table.
            objGen.AddToLogFile("Method : " + GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
            Return ""
        Finally
        End Try
    End Function

    '***************** Method to plot pulse, BP graph*****************
    <WebMethod()> _
    Public Shared Function PatientVitalSignChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim sbTableData As New StringBuilder
        Dim objIPVitalSignsBLL As New IPVitalSignsBLL
        Dim dtVitalSigns As New DataTable
        Dim objGen As New GenFunction
        Dim objSettingsBLL As New SettingsBLL
        Dim hostSettingsDto As New HospitalSettingsDto
        Try
            ' Settings are read once and reused both for the temperature caption and for the
            ' per-row choice of column.
            hostSettingsDto = objSettingsBLL.GetHospitalSettings()
            Dim FromDate As DateTime
            Dim ToDate As DateTime
            Dim strTemperature As String
            Dim strPulse As String
            Dim strBis As String
            Dim strSBP As String
            Dim strDBP As String
            Dim strSPO2 As String
            Dim dtReaded As DateTime
            ' Date handling matches PatientVitalSignTable: blanks become Nothing, filled values
            ' are parsed as dd/MM/yyyy hh:mm tt.
            If Not String.IsNullOrEmpty(paramData("FrmDate").Trim()) Then
                objGen.ConvertToDate(paramData("FrmDate").Trim(), FromDate, "dd/MM/yyyy hh:mm tt")
            Else
                FromDate = Nothing
            End If
            If Not String.IsNullOrEmpty(paramData("ToDate").Trim()) Then
                objGen.ConvertToDate(paramData("ToDate").Trim(), ToDate, "dd/MM/yyyy hh:mm tt")
            Else
                ToDate = Nothing
            End If
            dtVitalSigns = objIPVitalSignsBLL.GetVitalSignsAnaestheticMachine(paramData("IpNo"), FromDate, ToDate, False)
            If dtVitalSigns.Rows.Count > 0 Then
                sbTableData.Append("<chart palette='2' labelDisplay='Stagger' toolTipBorder='FFFF99' ")
                sbTableData.Append("  divLineAlpha='80'  showShadow='2' showValues='1' ")
                sbTableData.Append(" canvasBaseAlpha='50' divLineIsDashed='0' divLineDashLen='0' divLineDashGap='0' numberPrefix='' numberSuffix=''")
                sbTableData.Append(" chartTopMargin='30' chartBottomMargin='40'  chartLeftMargin='40'  chartRightMargin='40' useRoundEdges='0' legendBorderAlpha='1' slantLabels='1'>")
                ' DefaultUnitOfTemp drives both the caption and the plotted column: Temperature
                ' when it is exactly "C", FarenHeat otherwise.
                If hostSettingsDto.DefaultUnitOfTemp = "C" Then
                    strTemperature = "<dataset seriesName='Temperature(C)' color='66FF33' showValues='0' parentYAxis='S' anchorBorderColor='66FF33' anchorRadius='1' anchorBorderThickness='1'>" 'showValue=1 shows values above data points
                Else
                    strTemperature = "<dataset seriesName='Temperature(F)' color='66FF33' showValues='0' parentYAxis='S' anchorBorderColor='66FF33' anchorRadius='1' anchorBorderThickness='1'>" 'showValue=1 shows values above data points
                End If
                ' Every dataset is opened here and closed only after the loop, so the sets
                ' appended per row land inside it; all use parentYAxis='S'.
                strPulse = "<dataset seriesName='Pulse(/min)' color='CC0000' showValues='0' parentYAxis='S' anchorBorderColor='CC0000' anchorRadius='1' anchorBorderThickness='1'>" 'showValue=1 shows values above data points
                strBis = "<dataset seriesName='BIS(/min)' color='0099FF' showValues='0' parentYAxis='S' anchorBorderColor='0099FF' anchorRadius='1' anchorBorderThickness='1'>" 'showValue=1 shows values above data points
                strSBP = "<dataset seriesName='SBP(mmHg)' color='FF33FF' showValues='0' parentYAxis='S' anchorBorderColor='FF33FF' anchorRadius='1' anchorBorderThickness='1'>" 'showValue=1 shows values above data points
                strDBP = "<dataset seriesName='DBP(mmHg)' color='CC9900' showValues='0' parentYAxis='S' anchorBorderColor='CC9900' anchorRadius='1' anchorBorderThickness='1'>" 'showValue=1 shows values above data points
                strSPO2 = "<dataset seriesName='SPO2(%)' color='999999' showValues='0' parentYAxis='S' anchorBorderColor='999999' anchorRadius='1' anchorBorderThickness='1'>" 'showValue=1 shows values above data points
                sbTableData.Append("<categories>")
                For Each dRow As DataRow In dtVitalSigns.Rows
                    ' Each reading's time is parsed, then used as that category's label.
                    objGen.ConvertToDate(dRow("VitalsReadDate"), dtReaded, "dd/MM/yyyy hh:mm:ss tt")
                    ' Concatenating the DateTime converts it with the current culture, so the
                    ' label format follows the server locale.
                    sbTableData.Append("<category Label='" & dtReaded & "'   />")
                    If hostSettingsDto.DefaultUnitOfTemp = "C" Then
                        If Not IsDBNull(dRow("Temperature")) Then
                            strTemperature = strTemperature & "<set value='" & dRow("Temperature") & "' /> "
                        Else
                            ' A null reading still emits an empty set, keeping this series aligned
                            ' with the categories; the same pattern repeats for each vital below.
                            strTemperature = strTemperature & "<set value='' /> "
                        End If
                    Else
                        If Not IsDBNull(dRow("FarenHeat")) Then
                            strTemperature = strTemperature & "<set value='" & dRow("FarenHeat") & "' /> "
                        Else
                            strTemperature = strTemperature & "<set value='" & dRow("FarenHeat") & "' /> "
                        End If
                    End If
                    If Not IsDBNull(dRow("Pulse")) Then
                        strPulse = strPulse & "<set value='" & dRow("Pulse") & "' /> "
                    Else
                        strPulse = strPulse & "<set value='' /> "
                    End If

                    If Not IsDBNull(dRow("Bis")) Then
                        strBis = strBis & "<set value='" & dRow("Bis") & "' /> "
                    Else
                        strBis = strBis & "<set value='' /> "
                    End If
                    If Not IsDBNull(dRow("SBP")) Then
                        strSBP = strSBP & "<set value='" & dRow("SBP") & "' /> "
                    Else
                        strSBP = strSBP & "<set value='' /> "
                    End If
                    If Not IsDBNull(dRow("DBP")) Then
                        strDBP = strDBP & "<set value='" & dRow("DBP") & "' /> "
                    Else
                        strDBP = strDBP & "<set value='' /> "
                    End If
                    If Not IsDBNull(dRow("SPO2")) Then
                        strSPO2 = strSPO2 & "<set value='" & dRow("SPO2") & "' /> "
                    Else
                        strSPO2 = strSPO2 & "<set value='' /> "
                    End If
                Next
                ' Categories close before any dataset is appended, so the XML lists all labels
                ' first, then the six series.
                sbTableData.Append("</categories>")
                ' Each series string is closed here, matching the opening tag built before the
                ' loop.
                strTemperature = strTemperature + "</dataset>"
                strPulse = strPulse + "</dataset>"
                strBis = strBis + "</dataset>"
                strSBP = strSBP + "</dataset>"
                strDBP = strDBP + "</dataset>"
                strSPO2 = strSPO2 + "</dataset>"

                ' Style block that animates the canvas x and y scale from 0 and applies the y
                ' animation to trendlines.
                Dim str_animate As String = ""
                str_animate = "<styles>"
                str_animate = str_animate & "<definition>"
                str_animate = str_animate & "<style name='MyXScaleAnim' type='ANIMATION' duration='5' start='0' param='_xscale' />"
                str_animate = str_animate & "<style name='MyYScaleAnim' type='ANIMATION' duration='5' start='0' param='_yscale' />"
                str_animate = str_animate & "</definition>"
                str_animate = str_animate & "<application>"
                str_animate = str_animate & "<apply toObject='Canvas' styles='MyXScaleAnim' />"
                str_animate = str_animate & "<apply toObject='Canvas' styles='MyYScaleAnim' />"
                str_animate = str_animate & "<apply toObject='trendlines' styles='MyYScaleAnim' />"
                str_animate = str_animate & "</application>"
                str_animate = str_animate & "</styles>"
                ' Datasets are emitted in a fixed order, temperature, pulse, BIS, SBP, DBP, SPO2,
                ' which RealTimePatientVitalSignChart repeats in its output.
                sbTableData.Append(strTemperature + strPulse + strBis + strSBP + strDBP + strSPO2 + str_animate + "</chart>")
            Else
                sbTableData.Append("")
            End If
            ' With no rows nothing was appended, so the trimmed result is an empty string.
            Return sbTableData.ToString().Trim()
        Catch ex As Exception
            objGen.AddToLogFile("Method : " + GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Page method for live polling. It queries with no dates and True as the last argument, and
    ''' returns all rows joined into one string. Each row adds
    ''' "&amp;Label=&lt;time&gt;&amp;value=&lt;temp&gt;|&lt;pulse&gt;|&lt;bis&gt;|&lt;sbp&gt;|&lt;dbp&gt;|&lt;spo2&gt;",
    ''' e.g. "&amp;Label=02:05:09 PM&amp;value=37|72|45|120|80|98". An empty result or an exception
    ''' returns an empty string.
    ''' </summary>
    <WebMethod()> _
    Public Shared Function RealTimePatientVitalSignChart(ByVal paramData As Dictionary(Of String, String)) As String
        Dim objGen As New GenFunction
        Dim objIPVitalSignsBLL As New IPVitalSignsBLL
        Dim dtVitalSigns As New DataTable
        Dim sbTableData As New StringBuilder
        ' Declared once outside the loop and reused for every row's parsed time.
        Dim dtReaded As DateTime = Nothing
        Dim objSettingsBLL As New SettingsBLL
        Dim hostSettingsDto As New HospitalSettingsDto
        Try
            dtVitalSigns = objIPVitalSignsBLL.GetVitalSignsAnaestheticMachine(paramData("IpNo"), Nothing, Nothing, True)
            hostSettingsDto = objSettingsBLL.GetHospitalSettings()
            If dtVitalSigns.Rows.Count > 0 Then
                For Each dRow As DataRow In dtVitalSigns.Rows
                    objGen.ConvertToDate(dRow("VitalsReadDate"), dtReaded, "dd/MM/yyyy hh:mm:ss tt")
                    ' Only the time of day is sent, in 12-hour form with the invariant culture.
                    sbTableData.Append("&Label=" + dtReaded.ToString("hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture) + "")
                    ' Same unit rule as the chart: the Temperature column when exactly "C",
                    ' FarenHeat otherwise.
                    If hostSettingsDto.DefaultUnitOfTemp = "C" Then
                        sbTableData.Append("&value=" & dRow("Temperature") & "")
                    Else
                        sbTableData.Append("&value=" & dRow("FarenHeat") & "")
                    End If
                    ' The pipe-separated order after the temperature matches the dataset order
                    ' PatientVitalSignChart emits.
                    sbTableData.Append("|" & dRow("Pulse"))
                    sbTableData.Append("|" & dRow("Bis"))
                    sbTableData.Append("|" & dRow("SBP"))
                    sbTableData.Append("|" & dRow("DBP"))
                    sbTableData.Append("|" & dRow("SPO2"))
                Next
            End If
            Return sbTableData.ToString()
        Catch ex As Exception
            objGen.AddToLogFile("Method : " + GetCurrentMethod().Name + " , Exception: " + ex.Message + " Exception Path : " + Current.Request.RawUrl, ex, "", "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Maps the single-letter codes M, F and T to words; "O" and any other input, including an
    ''' empty string, return "Other".
    ''' </summary>
    Private Function GetGender(ByVal GenderCode As String) As String
        Select Case GenderCode
            Case "M"
                Return "Male"
            Case "F"
                Return "Female"
            Case "T"
                Return "Transgender"
            Case "O"
                Return "Other"
            Case Else
                Return "Other"
        End Select
    End Function

End Class
