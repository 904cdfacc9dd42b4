Imports System.Diagnostics
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Xunit

' Opens the page in headless Chromium as a user does, and reads the page after its scripts ran.
Public Class PageInBrowserTests
    ''' <summary>
    ''' Runs headless Chromium once against the page for this IpNo and PT_NO, and returns the DOM
    ''' that the browser prints to standard output.
    ''' </summary>
    Private Shared Function OpenPage(ipNo As String, ptNo As String) As String
        Dim chromium As New ProcessStartInfo("chromium") With {.RedirectStandardOutput = True, .RedirectStandardError = True}
        ' A new temporary profile directory on each run keeps runs from sharing browser state; the
        ' virtual time budget of 10000 lets the page's timers and requests advance up to ten
        ' seconds of virtual time before --dump-dom prints the DOM.
        For Each arg In {"--headless", "--no-sandbox", "--disable-gpu", "--disable-quic", "--no-first-run", "--disable-background-networking",
                         "--disable-component-update", "--disable-sync", "--user-data-dir=" & IO.Directory.CreateTempSubdirectory().FullName,
                         "--virtual-time-budget=10000", "--dump-dom", VitalSignsTests.Site & "?IpNo=" & ipNo & "&PT_NO=" & ptNo}
            chromium.ArgumentList.Add(arg)
        Next
        Using browser = Process.Start(chromium)
            ' Standard error is drained in the background and not awaited, so a full error pipe
            ' cannot stall the browser while standard output is read to its end.
            browser.StandardError.ReadToEndAsync()
            Dim dom = browser.StandardOutput.ReadToEnd()
            browser.WaitForExit()
            Return dom
        End Using
    End Function

    ' The part of the page from the element with this id up to the next element of the page's own.
    Private Shared Function Part(dom As String, id As String, nextId As String) As String
        ' Both ids must be in the DOM, with nextId after id; otherwise IndexOf gives -1 and
        ' Substring throws.
        Dim start = dom.IndexOf("id=""" & id & """")
        Return dom.Substring(start, dom.IndexOf("id=""" & nextId & """", start) - start)
    End Function

    ' A ward registration of a new in-patient; with an anaesthesia record of encounter 7 when asked.
    Private Shared Function Register(withAnaesthesiaRecord As Boolean) As String
        ' The same new IpNo also serves as PT_NO, so the patient row and the registration join on
        ' it.
        Dim ipNo = VitalSignsTests.NewIpNo()
        VitalSignsTests.Exec("INSERT INTO Patients (PT_NO, PTC_PTNAME, PTC_SEX) VALUES ($1, 'Asha Menon', 'F')", ipNo)
        VitalSignsTests.Exec("INSERT INTO WardRegistrations (IpNo, PT_NO, Ward, Bed) VALUES ($1, $1, 'Surgical', 'B4')", ipNo)
        If withAnaesthesiaRecord Then
            ' The record takes its RegistrationId from the Id the database assigned to the new
            ' registration.
            VitalSignsTests.Exec("INSERT INTO AnaesthesiaRecords (RegistrationId, EncounterId, OpNo, Shift) SELECT Id, 7, 'OP1', 'Morning' FROM WardRegistrations WHERE IpNo = $1", ipNo)
        End If
        Return ipNo
    End Function

    <Fact>
    Public Sub Page_ShowsBannerTableChartAndLiveChart()
        Dim ipNo = Register(True)
        ' Both readings are stored under encounter 7, the record's encounter, so the anaesthesia
        ' flowsheet of that encounter lists them as well.
        VitalSignsTests.SeedReading(ipNo, -5, 36.6, 72, 45, 120, 80, 98, 7)
        VitalSignsTests.SeedReading(ipNo, -3, 36.8, 75, 50, 118, 78, 97, 7)
        Dim dom = OpenPage(ipNo, ipNo)
        Dim infoBlock = Part(dom, "divInfoBlock", "hdnTempLabel")
        Assert.Contains("Inpatient: Asha Menon (" & ipNo & ") | IP No: " & ipNo & " | Ward: Surgical | Bed: B4", infoBlock)
        Assert.Contains("General Hospital", infoBlock)
        ' The two seeded readings give three <tr> tags in the table part, one more than the
        ' readings.
        Assert.Equal(3, Regex.Matches(Part(dom, "dvInvestigationResult", "dvVitalSignChart"), "<tr>").Count)
        Assert.Contains("<svg", Part(dom, "dvVitalSignChart", "dvRealTimeChart"))
        ' The live chart is the last part checked, so it runs to the end of the DOM; its label is
        ' the 12-hour time of the newest reading, three minutes back.
        Dim liveChart = dom.Substring(dom.IndexOf("id=""dvRealTimeChart"""))
        Assert.Contains("<svg", liveChart)
        Assert.Contains(">" & VitalSignsTests.Now.AddMinutes(-3).ToString("hh:mm:ss tt", CultureInfo.InvariantCulture) & "<", liveChart)
    End Sub

    ' Without an anaesthesia record, and with one whose encounter has no machine reading yet.
    <Fact>
    Public Sub Page_ShowsTheTableWithoutAnaesthesiaReadings()
        ' With the record, the reading keeps the default encounter 0 while the record's encounter
        ' is 7, so that encounter's flowsheet is empty.
        For Each withAnaesthesiaRecord In {False, True}
            Dim ipNo = Register(withAnaesthesiaRecord)
            VitalSignsTests.SeedReading(ipNo, -5, 36.6, 72, 45, 120, 80, 98)
            Dim dom = OpenPage(ipNo, ipNo)
            Assert.Contains("Inpatient: Asha Menon", dom)
            ' Each reading's blood pressure appears as SBP-DBP in a single cell.
            Assert.Contains("<td>120-80</td>", Part(dom, "dvInvestigationResult", "dvVitalSignChart"))
        Next
    End Sub
End Class
