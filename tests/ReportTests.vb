' The tests share the report file and the registry, so none runs beside another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ReportTests
    Public Shared ReadOnly TempPath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Windows/Temp/")

    Public Shared Function Sales() As Recordset
        Dim rs As New Recordset
        rs.Fields.Append("Region", DataTypeEnum.adVarChar, 20)
        rs.Fields.Append("Product", DataTypeEnum.adVarChar, 20)
        rs.Fields.Append("Amount", DataTypeEnum.adInteger, 10)
        rs.Open()
        ' The second product holds markup and an ampersand, so escaping can be checked. The groups
        ' total East 5 + 7 = 12, North 11 and West 2.
        For Each row As Object() In {New Object() {"East", "Pens", 5}, New Object() {"East", "<b>Ink</b> & Co", 7},
                                     New Object() {"North", "Paper", 11}, New Object() {"West", "Clips", 2}}
            rs.AddNew(New Object() {"Region", "Product", "Amount"}, row)
        Next
        Return rs
    End Function

    Public Shared Function NewReport(ByVal Right2Left As Boolean, ByVal ShowGroupNavigator As Boolean, ByVal ForceNewPage As Boolean) As DynamicReport
        Dim report As New DynamicReport
        ' The logo is a tiny file with a GIF header, written to the system temp folder that
        ' LogoImage is given as its source folder.
        File.WriteAllText(Path.GetTempPath() & "dr-logo.gif", "GIF89a")
        report.InitReport(Right2Left)
        report.SetTitle("Sales 2026")
        report.LogoImage("dr-logo.gif", Path.GetTempPath())
        report.SetReportHeader("Head one", "Head two")
        report.SetReportFooter("Foot line")
        report.SetCaption("Region", "Product", "Amount")
        report.GroubBy("Region", ShowGroupNavigator, ForceNewPage)
        Return report
    End Function

    ''' <summary>
    ''' Runs PopulateReport and returns the report that it wrote, or Nothing.
    ''' </summary>
    Public Shared Function Populate(ByVal report As DynamicReport, ByVal rs As Recordset) As String
        ' Deleting the report first stops a file left by an earlier test from passing for this
        ' one. If PopulateReport writes nothing, as in an expired trial, Nothing is returned.
        File.Delete(TempPath & "DynamicReport001.htm")
        report.PopulateReport(rs)
        If Not File.Exists(TempPath & "DynamicReport001.htm") Then Return Nothing
        Return File.ReadAllText(TempPath & "DynamicReport001.htm")
    End Function

    <Fact>
    Public Sub WritesGroupedReport()
        ' Removing the logo's copy first shows that this run is what puts it beside the report.
        File.Delete(TempPath & "dr-logo.gif")
        Dim html As String = Populate(NewReport(False, False, False), Sales())

        ' The two header lines are joined with <br>, and the product with markup appears escaped
        ' as text.
        For Each text As String In {"Sales 2026", "Head one<br>Head two", "Foot line", ">Region</td>", ">Product</td>", ">Amount</td>",
                                    ">Pens</td>", ">&lt;b&gt;Ink&lt;/b&gt; &amp; Co</td>", ">Paper</td>", ">Clips</td>"}
            Assert.Contains(text, html)
        Next
        ' There is one table and one Sum row per region, giving three of each.
        Assert.Equal(3, Regex.Matches(html, "<TABLE id=AutoNumber1 borderColor").Count)
        Assert.Equal(3, Regex.Matches(html, ">Sum</td>").Count)
        Assert.True(File.Exists(TempPath & "dr-logo.gif"))
    End Sub

    <Fact>
    Public Sub NavigatorLinksEveryGroup()
        Dim html As String = Populate(NewReport(False, True, False), Sales())

        ' Each link pairs an anchor name, numbered with six digits from 1 in group order, with the
        ' group's value.
        Dim links = Regex.Matches(html, "<a href='#(Group\d+)'>(\w+)</a>").Cast(Of Match).Select(Function(m) m.Groups(1).Value & " " & m.Groups(2).Value)
        Assert.Equal({"Group000001 East", "Group000002 North", "Group000003 West"}, links)
        Assert.Contains("<a name='Group000003'>West</a>", html)
    End Sub

    <Fact>
    Public Sub SumsRestartForEachGroup()
        Dim report As DynamicReport = NewReport(False, False, False)
        Dim rs As Recordset = Sales()
        ' "amount" still matches the Amount field despite its case, and a name the recordset lacks
        ' does not stop the report.
        report.SumFields(rs, "amount", "NoSuchColumn")
        Dim html As String = Populate(report, rs)

        ' The captured totals trace the rows as 12, 11 and 2, so each group's sum starts again
        ' from zero.
        Dim sums = Regex.Matches(html, ">Sum</td>\s*<td[^>]*></td>\s*<td[^>]*>(\d*)</td>").Cast(Of Match).Select(Function(m) m.Groups(1).Value)
        Assert.Equal({"12", "11", "2"}, sums)
    End Sub

    <Fact>
    Public Sub SumRowShowsOnlyNamedColumnsPastTen()
        ' Twelve integer columns, C0 to C11, share one row holding 0 to 11.
        Dim names As String() = Enumerable.Range(0, 12).Select(Function(i) "C" & i).ToArray()
        Dim rs As New Recordset
        For Each name As String In names
            rs.Fields.Append(name, DataTypeEnum.adInteger, 4)
        Next
        rs.Open()
        rs.AddNew(names, Enumerable.Range(0, 12).Cast(Of Object).ToArray())
        Dim report As New DynamicReport
        report.InitReport(False)
        report.SetCaption(names)
        report.GroubBy("C0", False, False)
        report.SumFields(rs, "C11")
        Dim html As String = Populate(report, rs)

        ' Matching starts inside the Sum label's own cell, so the cells found belong to C1 to C11.
        ' Ten are empty, then C11 shows 11, the only field named to SumFields.
        Dim sums = Regex.Matches(html.Substring(html.IndexOf(">Sum</td>")), "<td[^>]*>(\d*)</td>").Cast(Of Match).Select(Function(m) m.Groups(1).Value)
        Assert.Equal(Enumerable.Repeat("", 10).Concat({"11"}), sums)
    End Sub

    <Fact>
    Public Sub PageBreakOnlyBetweenGroupsWhenAsked()
        ' With three groups, a forced break comes only before the second and third, which makes
        ' two. Without the flag, no break is written at all.
        Assert.Equal(2, Regex.Matches(Populate(NewReport(False, False, True), Sales()), "page-break-before:always").Count)
        Assert.DoesNotContain("page-break-before", Populate(NewReport(False, False, False), Sales()))
    End Sub

    <Fact>
    Public Sub RightToLeftReport()
        Dim html As String = Populate(NewReport(True, False, False), Sales())

        Assert.Contains("<div align='right'>", html)
        Assert.Contains("dir=rtl", html)
        Assert.DoesNotContain("dir=ltr", html)
        ' In a right-to-left report the logo is aligned to the left.
        Assert.Contains("<IMG height=66 src='dr-logo.gif' width=186 align='left'", html)
    End Sub

    <Fact>
    Public Sub ThemeSetsHeaderImageAndColours()
        Dim report As DynamicReport = NewReport(False, False, False)
        ' The theme file is held for reading only, as for a user without write rights to System32.
        Using New FileStream(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Windows/System32/DC_DynamicReport_Theme.dat"), FileMode.Open, FileAccess.Read, FileShare.Read)
            ' ReadTheme has to work while the theme file can only be shared for reading.
            report.ReadTheme(DynamicReport.Theme_ID.Green)
        End Using
        ' Removing the header image first shows that this run copies it into the report's files
        ' folder.
        File.Delete(TempPath & "DynamicReport001_files/header04.gif")
        Dim html As String = Populate(report, Sales())

        ' The green theme's colours replace the default #6699ff, which must not appear anywhere in
        ' the report.
        For Each text As String In {"background='DynamicReport001_files/header04.gif'", "bgcolor='#C0DCC0'", "'bgcolor =#339933 align='left'>Region</td>",
                                    "'bgcolor =#CCFFCC align='left'>Pens</td>", "' bgcolor =#339933 align='left'>Sum</td>"}
            Assert.Contains(text, html)
        Next
        Assert.True(File.Exists(TempPath & "DynamicReport001_files/header04.gif"))
        Assert.DoesNotContain("#6699ff", html)
    End Sub

    <Fact>
    Public Sub WritesPrintedPageHeaderAndFooter()
        ' The header is preset to "old" and the footer removed, so both values must be written by
        ' the run.
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\Microsoft\Internet Explorer\PageSetup")
            key.SetValue("header", "old")
            key.DeleteValue("footer", False)
            Populate(NewReport(False, False, False), Sales())
        End Using

        Using key = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Internet Explorer\PageSetup")
            ' The printed header is left empty, and the footer carries the page-number pattern.
            Assert.Equal("", key.GetValue("header"))
            Assert.Equal("&w&bPage &p of &P", key.GetValue("footer"))
        End Using
    End Sub

    <Fact>
    Public Sub ContainerDisposesReport()
        Dim container As New System.ComponentModel.Container
        ' Passing a container adds the report to it, so disposing the container disposes the
        ' report and raises Disposed.
        Dim report As New DynamicReport(container)
        Dim disposed As Boolean
        AddHandler report.Disposed, Sub() disposed = True

        Assert.Same(report, container.Components(0))
        container.Dispose()
        Assert.True(disposed)
    End Sub
End Class
