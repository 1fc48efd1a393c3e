''' <summary>
''' The product's trial: the day of first use is kept in the current user's settings, and the
''' product is not licensed once more than the trial's days have passed since then.
''' </summary>
Public Class MyProtection
    Private m_ProductName As String
    Private m_Seed As String
    Private m_BaseDate As Date
    Private m_TrialDays As Integer

    Public Sub SetInformation(ByVal str_ProductName As String)
        m_ProductName = str_ProductName
    End Sub

    Public Sub SetAlgorithms(ByVal int_Year As Integer, ByVal int_Month As Integer, ByVal int_Day As Integer, ByVal str_Seed As String)
        'The trial's record is counted in days from this date and kept under the seed
        m_BaseDate = DateSerial(int_Year, int_Month, int_Day)
        m_Seed = str_Seed
    End Sub

    Public Sub SetLicense(ByVal int_Days As Integer)
        m_TrialDays = int_Days
    End Sub

    Public ReadOnly Property NotLicensed() As Boolean
        Get
            Return DaysUsed() > m_TrialDays
        End Get
    End Property

    Public Sub ShowAuthor()
        Console.WriteLine(m_ProductName & ": " & Math.Max(m_TrialDays - DaysUsed(), 0).ToString & " days left in the trial")
    End Sub

    Private Function DaysUsed() As Long
        'The first call records the day of first use
        Dim lngToday As Long = DateDiff(DateInterval.Day, m_BaseDate, Today)
        Dim strFirstUse As String = GetSetting(m_ProductName, m_Seed, "FirstUse", "")
        If strFirstUse = "" Then
            strFirstUse = lngToday.ToString
            SaveSetting(m_ProductName, m_Seed, "FirstUse", strFirstUse)
        End If
        Return lngToday - CLng(strFirstUse)
    End Function
End Class
