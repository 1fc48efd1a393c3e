' A host's part: fill a recordset, set up a DynamicReport and write the report.
Module Example
    ''' <summary>
    ''' Each AddNew call takes the field names and their values in matching order and saves one row
    ''' at once. The five rows give three regions: East, North and West.
    ''' </summary>
    Sub Main()
        Dim sales As New Recordset
        sales.Fields.Append("Region", DataTypeEnum.adVarChar, 20)
        sales.Fields.Append("Product", DataTypeEnum.adVarChar, 30)
        sales.Fields.Append("Amount", DataTypeEnum.adInteger, 10)
        sales.Open()
        sales.AddNew(New Object() {"Region", "Product", "Amount"}, New Object() {"East", "Pens", 120})
        sales.AddNew(New Object() {"Region", "Product", "Amount"}, New Object() {"East", "Paper", 80})
        sales.AddNew(New Object() {"Region", "Product", "Amount"}, New Object() {"North", "Ink", 45})
        sales.AddNew(New Object() {"Region", "Product", "Amount"}, New Object() {"West", "Pens", 60})
        sales.AddNew(New Object() {"Region", "Product", "Amount"}, New Object() {"West", "Folders", 25})

        Dim report As New DynamicReport
        report.InitReport(False)
        report.SetTitle("Sales by Region")
        report.LogoImage("logo.gif", AppDomain.CurrentDomain.BaseDirectory)
        report.SetReportHeader("Quarterly sales", "All regions")
        report.SetReportFooter("End of report")
        report.SetCaption("Region", "Product", "Amount")
        ' The rows are grouped by Region. The second flag asks for a navigator of links to each
        ' group, and the third, which is False here, would start each group on a new printed page.
        report.GroubBy("Region", True, False)
        ' Each region gets a Sum row for Amount: for example East 120 + 80 = 200, North 45 and
        ' West 85.
        report.SumFields(sales, "Amount")
        report.ReadTheme(DynamicReport.Theme_ID.Blue)
        report.PopulateReport(sales)

        'PopulateReport writes the report into the Windows folder's Temp
        Dim windows As String = CreateObject("WScript.Shell").SpecialFolders("Fonts")
        ' The Fonts folder's path ends in "Fonts", so cutting its last five characters leaves the
        ' Windows folder with its trailing backslash. For example, "C:\Windows\Fonts" becomes
        ' "C:\Windows\", and adding "Temp\DynamicReport001.htm" names the written report.
        Console.WriteLine(IO.Path.GetFullPath(Mid(windows, 1, Len(windows) - 5) & "Temp\DynamicReport001.htm"))
    End Sub
End Module
