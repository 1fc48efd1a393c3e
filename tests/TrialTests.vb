''' <summary>
''' Checks that PopulateReport writes no report once the stored day of first use lies 31 days before
''' today. Afterwards it restores the user's previous record, or deletes it if there was none.
''' </summary>
Public Class TrialTests
    Private Const Product As String = "DC Dynamic Report"
    Private Const Seed As String = "<LICENSE_SEED>"

    <Fact>
    Public Sub ExpiredTrialWritesNoReport()
        Dim firstUse As String = GetSetting(Product, Seed, "FirstUse", "")
        SaveSetting(Product, Seed, "FirstUse", (DateDiff(DateInterval.Day, DateSerial(1971, 12, 10), Today) - 31).ToString)
        Try
            Assert.Null(ReportTests.Populate(ReportTests.NewReport(False, False, False), ReportTests.Sales()))
        Finally
            If firstUse = "" Then DeleteSetting(Product, Seed, "FirstUse") Else SaveSetting(Product, Seed, "FirstUse", firstUse)
        End Try
    End Sub
End Class
