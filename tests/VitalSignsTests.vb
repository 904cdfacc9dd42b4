Imports System.Globalization
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json
Imports Npgsql
Imports Xunit

' The tests share the hospital settings row, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Speaks HTTP to the site that start.sh serves; each test seeds its own rows under an IpNo of its own.
Public Class VitalSignsTests
    ''' <summary>
    ''' The page address; Post sends web-method calls to this address with "/" and the method name
    ''' appended.
    ''' </summary>
    Friend Const Site As String = "http://127.0.0.1:8080/AnaestheticMachineVitalSigns.aspx"
    ''' <summary>
    ''' The connection Exec uses to seed and delete rows directly.
    ''' </summary>
    Private Const Db As String = "Host=localhost;Database=emr;Username=emr;Password=emr"
    Private Shared ReadOnly Http As New HttpClient
    ''' <summary>
    ''' Now is captured once, so seeded times and expected strings agree throughout a run.
    ''' </summary>
    Friend Shared ReadOnly Now As DateTime = DateTime.Now

    ''' <summary>
    ''' The parameters have no names, so they bind by position to $1, $2, ... in the order given;
    ''' each call opens its own connection.
    ''' </summary>
    Friend Shared Sub Exec(sql As String, ParamArray values() As Object)
        Using con As New NpgsqlConnection(Db)
            con.Open()
            Using cmd As New NpgsqlCommand(sql, con)
                For Each value In values
                    cmd.Parameters.Add(New NpgsqlParameter With {.Value = value})
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Readings of the in-patient at these minutes from now: temperature, pulse, BIS, SBP, DBP, SPO2.
    Friend Shared Sub SeedReading(ipNo As String, minutes As Integer, temp As Decimal, pulse As Integer, bis As Integer, sbp As Integer, dbp As Integer, spo2 As Integer,
                                  Optional encounterId As Integer = 0)
        ' Subtracting Now's milliseconds makes each stored time fall on a whole second.
        ' encounterId defaults to 0.
        Exec("INSERT INTO AnaesMachineVitalSigns (IpNo, VitalsReadDate, Temperature, Pulse, Bis, SBP, DBP, SPO2, EncounterId) VALUES ($1, $2, $3, $4, $5, $6, $7, $8, $9)",
             ipNo, Now.AddMinutes(minutes).AddMilliseconds(-Now.Millisecond), temp, pulse, bis, sbp, dbp, spo2, encounterId)
    End Sub

    Friend Shared Function NewIpNo() As String
        ' "T" plus 12 hex digits of a new GUID gives a 13-character id that is unique per call;
        ' the DELETE then clears any readings left under it.
        Dim ipNo As String = "T" & Guid.NewGuid().ToString("N").Substring(0, 12)
        Exec("DELETE FROM AnaesMachineVitalSigns WHERE IpNo = $1", ipNo)
        Return ipNo
    End Function

    ''' <summary>
    ''' The date bounds go as minute-precision text in dd/MM/yyyy hh:mm tt form. The default window
    ''' runs from 30 minutes before Now to 1 minute after, so a reading 60 minutes back falls
    ''' outside it. The answer's "d" property holds the method's string result.
    ''' </summary>
    Private Shared Function Post(method As String, ipNo As String, Optional fromMinutes As Integer = -30, Optional toMinutes As Integer = 1) As String
        Dim body = JsonSerializer.Serialize(New With {.paramData = New Dictionary(Of String, String) From {
            {"IpNo", ipNo},
            {"FrmDate", Now.AddMinutes(fromMinutes).ToString("dd/MM/yyyy hh:mm tt", CultureInfo.InvariantCulture)},
            {"ToDate", Now.AddMinutes(toMinutes).ToString("dd/MM/yyyy hh:mm tt", CultureInfo.InvariantCulture)}}})
        Dim answer = Http.PostAsync(Site & "/" & method, New StringContent(body, Encoding.UTF8, "application/json")).Result
        ' A non-success status throws and fails the test.
        answer.EnsureSuccessStatusCode()
        Return JsonDocument.Parse(answer.Content.ReadAsStringAsync().Result).RootElement.GetProperty("d").GetString()
    End Function

    Private Shared Function Count(text As String, part As String) As Integer
        ' Counts non-overlapping occurrences from the length removed: "<tr><tr>" with "<tr>" gives
        ' (8 - 0) \ 4 = 2.
        Return (text.Length - text.Replace(part, "").Length) \ part.Length
    End Function

    <Fact>
    Public Sub PageLoad_FillsPrintBannerDatesAndTemperatureLabel()
        ' NewIpNo also supplies a unique PT_NO and DoCode.
        Dim ptNo = NewIpNo(), doCode = NewIpNo()
        ' The date of birth is 40 years ago plus one day, so the birthday falls tomorrow and the
        ' age in completed years is 39.
        Exec("INSERT INTO Patients (PT_NO, PTC_TITLE, PTC_PTNAME, PTC_SEX, PTD_DOB) VALUES ($1, 'Mrs.', 'JANE DOE', 'F', $2)", ptNo, Now.Date.AddYears(-40).AddDays(1))
        Exec("INSERT INTO Doctors VALUES ($1, 'Dr. Ravi Rao', 'MD', 'Anaesthesia', 'ANAESTHESIOLOGY')", doCode)
        ' IpNo=X matches no registration; the banner must still fill from PT_NO and DoCode.
        Dim html = Http.GetStringAsync(Site & "?IpNo=X&PT_NO=" & ptNo & "&DoCode=" & doCode).Result
        Dim banner = html.Substring(html.IndexOf("id=""divInfoBlock"""))
        banner = banner.Substring(0, banner.IndexOf("hdnTempLabel"))
        ' The upper-case name is expected in title case, after the title.
        Assert.Contains("Mrs. Jane Doe", banner)
        Assert.Contains("Female", banner)
        Assert.Contains("Age: 39", banner)
        Assert.Contains("Dr. Ravi Rao", banner)
        Assert.Contains("Department of Anaesthesiology", banner)
        Assert.Contains("General Hospital", banner)
        ' No "[" remains, so every placeholder in the banner was replaced.
        Assert.DoesNotContain("[", banner)
        Assert.Matches("id=""txtFrmDate""[^>]*value=""\d\d/\d\d/\d{4} \d\d:\d\d [AP]M""", html)
        Assert.Matches("id=""txtToDate""[^>]*value=""\d\d/\d\d/\d{4} \d\d:\d\d [AP]M""", html)
        ' With the setting at C, the hidden label reads Temperature(C).
        Assert.Contains("id=""hdnTempLabel"" type=""hidden"" value=""Temperature(C)""", html)
    End Sub

    <Fact>
    Public Sub Table_ListsReadingsBetweenTheDatesOldestFirst()
        Dim ipNo = NewIpNo()
        ' This reading at -60 minutes lies outside the default window, so only the other three
        ' appear: four <tr> tags, and no 130-85.
        SeedReading(ipNo, -60, 37.5, 90, 40, 130, 85, 95)
        SeedReading(ipNo, -5, 36.6, 72, 45, 120, 80, 98)
        ' A zero temperature is expected as 0.0°C with 0°F on the Fahrenheit side, not 32.
        SeedReading(ipNo, -3, 0, 70, 50, 118, 78, 97)
        ' A row with only SBP and DBP leaves both temperature figures blank.
        Exec("INSERT INTO AnaesMachineVitalSigns (IpNo, VitalsReadDate, SBP, DBP) VALUES ($1, $2, 119, 79)", ipNo, Now.AddMinutes(-1))
        Dim table = Post("PatientVitalSignTable", ipNo)
        Assert.Equal(4, Count(table, "<tr>"))
        Assert.DoesNotContain("130-85", table)
        ' Oldest first: the reading at -5 minutes comes before the one at -3.
        Assert.True(table.IndexOf("120-80") < table.IndexOf("118-78"))
        Assert.Contains(Now.AddMinutes(-5).ToString("dd/MM/yyyy hh:mm:ss tt", CultureInfo.InvariantCulture), table)
        ' 36.6 × 9 / 5 + 32 = 97.88, which the query rounds to 97.9.
        Assert.Contains("<td>36.6<sup>o</sup>C - 97.9<sup>o</sup>F</td>", table)
        Assert.Contains("<td>0.0<sup>o</sup>C - 0<sup>o</sup>F</td>", table)
        Assert.Contains("<td><sup>o</sup>C - <sup>o</sup>F</td>", table)
    End Sub

    <Fact>
    Public Sub Chart_GivesOneSeriesForEachVitalSign()
        Dim ipNo = NewIpNo()
        SeedReading(ipNo, -5, 36.6, 72, 45, 120, 80, 98)
        SeedReading(ipNo, -3, 37, 70, 50, 118, 78, 97)
        Dim chart = Post("PatientVitalSignChart", ipNo)
        Dim xml = XDocument.Parse(chart).Root
        ' One category for each of the two readings.
        Assert.Equal(2, xml.Element("categories").Elements("category").Count())
        Dim series = xml.Elements("dataset").ToDictionary(Function(d) d.Attribute("seriesName").Value,
                                                          Function(d) String.Join(",", d.Elements("set").Select(Function(s) s.Attribute("value").Value)))
        ' Temperatures carry one decimal place, so 37 appears as 37.0.
        Assert.Equal("36.6,37.0", series("Temperature(C)"))
        Assert.Equal("72,70", series("Pulse(/min)"))
        Assert.Equal("45,50", series("BIS(/min)"))
        Assert.Equal("120,118", series("SBP(mmHg)"))
        Assert.Equal("80,78", series("DBP(mmHg)"))
        Assert.Equal("98,97", series("SPO2(%)"))
    End Sub

    <Fact>
    Public Sub Chart_TemperatureInFahrenheitAfterTheHospitalSetting()
        Dim ipNo = NewIpNo()
        SeedReading(ipNo, -5, 37, 72, 45, 120, 80, 98)
        ' The shared settings row is switched to F, and Finally sets it back to C for later tests;
        ' 37°C becomes 98.6°F.
        Exec("UPDATE HospitalSettings SET DefaultUnitOfTemp = 'F'")
        Try
            Assert.Contains("<dataset seriesName='Temperature(F)' color='66FF33' showValues='0' parentYAxis='S' anchorBorderColor='66FF33' anchorRadius='1' anchorBorderThickness='1'><set value='98.6' />",
                            Post("PatientVitalSignChart", ipNo))
        Finally
            Exec("UPDATE HospitalSettings SET DefaultUnitOfTemp = 'C'")
        End Try
    End Sub

    <Fact>
    Public Sub RealTime_GivesTheNewestReading()
        Dim ipNo = NewIpNo()
        SeedReading(ipNo, -5, 36.6, 72, 45, 120, 80, 98)
        SeedReading(ipNo, -2, 36.8, 75, 48, 121, 79, 99)
        ' The real-time answer is the newest reading (2 minutes back): its 12-hour time, then
        ' temperature, pulse, BIS, SBP, DBP and SPO2 joined by "|".
        Assert.Equal("&Label=" & Now.AddMinutes(-2).ToString("hh:mm:ss tt", CultureInfo.InvariantCulture) & "&value=36.8|75|48|121|79|99",
                     Post("RealTimePatientVitalSignChart", ipNo))
    End Sub

    <Fact>
    Public Sub NoReadings_GivesTheNoDataRowAndAnEmptyChart()
        Dim ipNo = NewIpNo()
        ' With no readings, the table holds a no-data message and the chart answer is an empty
        ' string.
        Assert.Contains("No data to display", Post("PatientVitalSignTable", ipNo))
        Assert.Equal("", Post("PatientVitalSignChart", ipNo))
    End Sub
End Class
