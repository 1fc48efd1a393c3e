Imports System.ComponentModel
Imports ADODB

Public Class DynamicReport
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

    ''' <summary>
    ''' Adding to the container lets the container dispose this component with its other members.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    'Object declarations
    Private oMaster As New Recordset

    'Variable declarations
    Private FieldsCount As Integer
    Private HeaderLines As String
    Private FooterLines As String
    Private m_GroupHeaderForeColor As String = "#000080"
    Private m_HeaderLineForeColor As String = "#000080"
    Private m_HeaderFile As String = "header01.gif"
    Private m_GroupBookMarkBkColor As String = "#C0C0C0"
    Private m_GroupHeaderBkColor As String = "#6699ff"
    Private m_GroupBkColor As String = "#99CCFF"
    Private m_GroupFooterBkColor As String = "#6699ff"
    Private m_GroupField As String
    Private aGroupVal As Long()
    Private aCaption As New Collection
    Private aSumFields As New Collection
    Private aSumFieldsPos As New Collection
    Private m_LogoFile As String
    Private m_LogoPath As String
    Private m_HeaderText As String
    Private m_StrSumFields As String
    Private m_PageBreak As Boolean
    Private oInitValues As New InitValues
    Private m_Alignment As String
    Private m_Direction As String = "ltr"
    ''' <summary>
    ''' The quotes are part of the value because it is concatenated straight into an attribute.
    ''' </summary>
    Private m_LogoAlign As String = "'Right'"
    Private m_ShowGroupNavigator As Boolean = True
    Private MyProtect As MyProtection
    Private ProductName As String

    Public Enum Theme_ID
        Classic = 1
        Blue = 2
        Red = 3
        Green = 4
        Simple = 5
        Transparent = 6
    End Enum

    'This structure is used to read values from the theme file
    Public Structure InitValues
        <VBFixedString(15)> Public Theme_ReportHeader As String
        <VBFixedString(10)> Public Theme_GroupBookMark As String
        <VBFixedString(10)> Public Theme_GroupHeader As String
        <VBFixedString(10)> Public Theme_GroupCell As String
        <VBFixedString(10)> Public Theme_GroupFooter As String
    End Structure

    Private Function ZeroPad(ByVal str_String As String, ByVal int_Count As Byte) As String
        'This function pads a number by zeros
        If str_String <> "" Then
            ' Example: "12" with a count of 6 gives "0000" & "12" = "000012". The trimmed text
            ' must not be longer than int_Count. An empty string returns Nothing.
            ZeroPad = New String("0"c, int_Count - Len(Trim$(str_String))) & Trim$(str_String)
        End If
    End Function

    Private Function HtmlText(ByVal value As Object) As String
        'This function encodes a data value so that it shows as plain text in the HTML file
        Dim text As String = Convert.ToString(value)
        ' "&" is replaced first so the entities added afterwards are not encoded again.
        Return text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;").Replace("""", "&quot;").Replace("'", "&#39;")
    End Function

    Public Sub ReadTheme(ByVal int_ThemeID As Theme_ID)
        'This routine reads the theme header, background, master table ... from the theme file
        Dim strPath As String
        Dim WshShell As Object
        WshShell = CreateObject("WScript.Shell")
        strPath = WshShell.SpecialFolders("Fonts") 'Windows/Fonts
        ' This removes "Fonts" (5 characters) from the Fonts folder path and keeps the Windows
        ' folder with its trailing backslash. For example, "C:\Windows\Fonts" becomes
        ' "C:\Windows\".
        strPath = Mid(strPath, 1, Len(strPath) - 5)
        strPath &= "System32\"  'Windows + System32

        ' Record length 55 matches InitValues: one 15-character field plus four 10-character
        ' fields. The theme ID is used directly as the record number, so Classic reads record 1
        ' and Transparent reads record 6.
        FileOpen(1, strPath & "\DC_DynamicReport_Theme.dat", OpenMode.Random, OpenAccess.Read, OpenShare.Shared, 55)
        FileGet(1, oInitValues, int_ThemeID)
        With oInitValues
            m_HeaderFile = .Theme_ReportHeader.Trim
            m_GroupBookMarkBkColor = .Theme_GroupBookMark.Trim
            m_GroupHeaderBkColor = .Theme_GroupHeader.Trim
            m_GroupBkColor = .Theme_GroupCell.Trim
            m_GroupFooterBkColor = .Theme_GroupFooter.Trim
        End With
        FileClose(1)
    End Sub

    ''' <summary>
    ''' This must be called before PopulateReport, which reads m_GroupField on every row.
    ''' </summary>
    Public Sub GroubBy(ByVal str_GroupField As String, ByVal ShowGroupNavigator As Boolean, ByVal ForceNewPage As Boolean)
        'Property to specify a group column and page separator
        m_GroupField = str_GroupField
        m_PageBreak = ForceNewPage
        m_ShowGroupNavigator = ShowGroupNavigator
    End Sub

    Public Sub InitReport(ByVal Right2Left As Boolean)
        'Init the alignment and the direction of the report
        If Not Right2Left Then
            m_Alignment = "'left'"
        Else
            m_Alignment = "'right'"
        End If
    End Sub

    Public Sub LogoImage(ByVal str_LogoFile As String, ByVal str_LogoPath As String)
        'A routine to set the logo path and file name
        m_LogoFile = str_LogoFile
        m_LogoPath = str_LogoPath
    End Sub

    Public Sub SetTitle(ByVal str_Title As String)
        'This routine sets the report title
        m_HeaderText = str_Title
    End Sub

    ''' <summary>
    ''' Columns are matched by name, case-insensitively, and the first match wins. Positions are
    ''' resolved against this recordset, so it must have the same field order as the one given to
    ''' PopulateReport. Repeated calls append.
    ''' </summary>
    Public Sub SumFields(ByRef ReportTable As Recordset, ByVal ParamArray str_Line() As String)
        'This routine contains the Handler which allows you to define a column to be summed in the group bar
        Dim i As Integer
        Dim str_Word As String

        For Each str_Word In str_Line
            'Used to format data type and spannign 
            aSumFields.Add(str_Word)

            'Indicates the location of corresponding column
            For i = 0 To ReportTable.Fields.Count - 1
                If UCase(ReportTable.Fields(i).Name) = UCase(str_Word) Then
                    aSumFieldsPos.Add(i)
                    m_StrSumFields &= i.ToString & " "
                    Exit For
                End If
            Next i
        Next
    End Sub

    Public Sub PopulateReport(ByRef ReportTable As Recordset)
        'This is the main process of the report.  It is used to populate the HTML file and to view it in the explorer
        Dim aColPercentage As Collection
        Dim strFileName As String
        Dim intFileNum As Integer
        Dim GroupValBegin, GroupValEnd As String
        Dim lngCounter As Long
        Dim strHtml As String = ""
        Dim TableBorder As String = "1"
        Dim TableCellSpacing As String = "1"
        Dim TableCellPadding As String = "1"
        Dim TotalSumWidth As Integer
        Dim GroupId As String
        Dim FieldNum As Integer
        Dim WshTemp As Object
        Dim strWinPath, strTempPath, strModulePath, strHeaders, strFooters As String

        'Initialize the collections
        aColPercentage = New Collection

        strHeaders = "HKEY_CURRENT_USER\Software\Microsoft\Internet Explorer\PageSetup\header"
        strFooters = "HKEY_CURRENT_USER\Software\Microsoft\Internet Explorer\PageSetup\footer"

        ' From here on, any failing statement is skipped and the method carries on. A missing old
        ' file in Kill, an existing folder in MkDir or a failed FileCopy therefore do not stop the
        ' report.
        On Error Resume Next

        ' The check runs before any registry, file or folder change, so an unlicensed call leaves
        ' nothing behind.
        MyProtect = New MyProtection
        ProductName = "DC Dynamic Report"
        MyProtect.SetInformation(ProductName)
        MyProtect.SetAlgorithms(1971, 12, 10, "<LICENSE_SEED>")
        MyProtect.SetLicense(30)
        MyProtect.ShowAuthor()

        If MyProtect.NotLicensed Then
            MsgBox("Trial Version expired")
            Exit Sub
        End If

        'Record the recordset to be processed into the report object
        oMaster = ReportTable

        'Set the printed page header and footer
        WshTemp = CreateObject("WScript.Shell")
        ' These write Internet Explorer's page setup under HKEY_CURRENT_USER, so they stay in
        ' effect for any later printing by this user. The header is cleared, and the footer
        ' carries the page number (&p) and page count (&P).
        WshTemp.RegWrite(strHeaders, "", "REG_SZ")
        WshTemp.RegWrite(strFooters, "&w&bPage &p of &P", "REG_SZ")

        strWinPath = WshTemp.SpecialFolders("Fonts") 'Windows/Fonts
        strWinPath = Mid(strWinPath, 1, Len(strWinPath) - 5)
        strTempPath = strWinPath & "Temp\" 'Windows + Temp
        strModulePath = strWinPath & "System32\"  'Windows + System32

        'if the file already exists then kill it
        strFileName = strTempPath & "DynamicReport001.htm"
        ' The old file is deleted first because opening in Binary mode does not truncate it. Bytes
        ' past the end of a shorter new report would otherwise remain.
        Kill(strFileName)

        'Hook the file for output
        intFileNum = FreeFile()
        FileOpen(intFileNum, strFileName, OpenMode.Binary, OpenAccess.Write)

        strHtml = strHtml & "<div align=" & m_Alignment & "> " & vbCrLf

        'Change the order of the image alignment in case of Right-To-Left
        If m_Alignment = "'right'" Then
            m_LogoAlign = "'left'"
            m_Direction = "rtl"
        End If

        'Copy neccessary files and folders to the Temp directory
        MkDir(strTempPath & "DynamicReport001_files\")
        FileCopy(m_LogoPath & m_LogoFile, strTempPath & "\" & m_LogoFile)
        FileCopy(strModulePath & "DCDR\" & m_HeaderFile, strTempPath & "DynamicReport001_files\" & m_HeaderFile)

        'Write the header of the report in the HTML file
        strHtml &= "<DIV align= " & m_Alignment & " >"
        strHtml &= "<TABLE id=AutoNumber1 style='BORDER-COLLAPSE: collapse; border-left-medium none; border-top-medium none; border-bottom-medium none' borderColor=#111111 " & vbCrLf
        strHtml &= "height=80 cellPadding=1 width='100%' background='DynamicReport001_files/" & m_HeaderFile & "' border=1 + align=" & m_LogoAlign & " dir=" & m_Direction & ">" & vbCrLf
        strHtml &= "<TBODY>" & vbCrLf
        strHtml &= "<TR>" & vbCrLf
        strHtml &= "<TD width=560 height=80 style='border-style: none; border-width: medium'>" & vbCrLf
        strHtml &= "<H1 dir=" & m_Direction & " align=" & m_Alignment & "><FONT color=#000080>" & m_HeaderText & "<FONT " & vbCrLf
        strHtml &= "size=+0></H1></TD>"
        strHtml &= "<TD width=200 height=80 style='border-left-style: none; border-left-width: medium; border-top-color: #111111; border-top-width: 1; border-bottom-color: #111111; border-bottom-width: 1'>" & vbCrLf
        strHtml &= "<IMG height=66 src='" & m_LogoFile & "' width=186 align=" & m_LogoAlign & ""
        strHtml &= " border=0></TD></TR></TBODY></TABLE>" & vbCrLf
        strHtml &= "</div>" & vbCrLf
        strHtml &= "<p>&nbsp;</p>"
        strHtml &= "<p>&nbsp;</p>"
        strHtml &= "<p>&nbsp;</p>"
        strHtml &= HeaderLines & vbCrLf

        'Define specific variables for the HTML file
        lngCounter = 0
        FieldsCount = oMaster.Fields.Count

        For FieldNum = 0 To FieldsCount - 1
            TotalSumWidth += oMaster.Fields(FieldNum).DefinedSize
        Next

        'Calculate width percentage of each column and update the collection
        For FieldNum = 0 To FieldsCount - 1
            ' Each column's width is its share of the summed DefinedSize. Example: sizes 10, 30
            ' and 60 give '10%', '30%' and '60%'. The quotes are included because the value is
            ' inserted as a bare attribute.
            aColPercentage.Add("'" & CInt(oMaster.Fields(FieldNum).DefinedSize / TotalSumWidth * 100).ToString & "%" & "'")
        Next
        ' This gives FieldsCount + 1 slots, indexed by field position rather than by position in
        ' the sum list.
        ReDim aGroupVal(FieldsCount)

        If m_ShowGroupNavigator Then
            'Define the group by fields 
            strHtml &= "<h2 align=" & m_Alignment & ">" & vbCrLf
            oMaster.MoveFirst()
            ' Each row is compared with the next. When the value changes, a link is written for
            ' the group just finished. The last group has no following change, so it is written
            ' after the loop.
            Do Until oMaster.EOF
                GroupValBegin = CStr(oMaster.Fields(m_GroupField).Value)
                oMaster.MoveNext()
                GroupValEnd = CStr(oMaster.Fields(m_GroupField).Value)

                'Don't do anything if you reach the end of the recordset
                If oMaster.EOF Then Exit Do

                'If we have a new group then save it's info
                If GroupValEnd <> GroupValBegin Then
                    lngCounter += 1
                    ' Links are numbered in the same order as the anchors in the second pass, so
                    ' the first group is Group000001 in both places.
                    GroupId = "Group" & ZeroPad(lngCounter.ToString, 6)
                    strHtml &= "<u><font color='#000080'><a href='#" & GroupId & "'>" & HtmlText(GroupValBegin) & "</a></font></u><br>" & vbCrLf
                End If
            Loop
            lngCounter += 1
            GroupId = "Group" & ZeroPad(lngCounter.ToString, 6)
            strHtml &= "<u><font color='#000080'><a href='#" & GroupId & "'>" & HtmlText(GroupValEnd) & "</a></font></u><br>" & vbCrLf
        End If

        strHtml &= "</h2>" & vbCrLf

        'Init the recordset and calculate the number of groups
        lngCounter = 0
        ' This rewinds after the navigator pass walked the recordset to EOF.
        oMaster.MoveFirst()

        'Define specific variables for the HTML file
        lngCounter += 1
        GroupId = "Group" & ZeroPad(lngCounter.ToString, 6)
        strHtml &= "<p></p>"
        'Used to create the group header bar with bookmarks to nevigate between groups
        strHtml &= "<table border='0' cellpadding='0' cellspacing='0' style='border-collapse: collapse' bordercolor='#111111' width='100%' id='AutoNumber1' bgcolor='" & m_GroupBookMarkBkColor & "'>"
        strHtml += "<tr><td width='100%'><p align=" & m_Alignment & "><b><font color='" & m_GroupHeaderForeColor & "'><a name='" & GroupId & "'>" & HtmlText(oMaster.Fields(m_GroupField).Value) & "</a></font></b></td></tr>"
        strHtml &= "</table>"
        strHtml &= "<p></p>"
        strHtml &= "<TABLE id=AutoNumber1 borderColor=#99ccff cellSpacing=" & TableCellSpacing & " cellPadding=" & TableCellPadding & " width='100%' border=" & TableBorder & " dir=" & m_Direction & " style='border-collapse: collapse'>"
        strHtml &= "<tr>" & vbCrLf
        'Init the caption
        For FieldNum = 0 To FieldsCount - 1
            strHtml &= "<td align=" & m_Alignment & " width=" & aColPercentage(FieldNum + 1) & "bgcolor =" & m_GroupHeaderBkColor & " align=" & m_Alignment & ">" & aCaption(FieldNum + 1) & "</td>" & vbCrLf
        Next
        strHtml &= "</tr>" & vbCrLf

        'Begin the report
        Do Until oMaster.EOF
            strHtml &= "<tr>" & vbCrLf

            'Store the old field in the temp variable and update the other variables
            GroupValBegin = CStr(oMaster.Fields(m_GroupField).Value)

            'Populate and format the table
            For FieldNum = 0 To FieldsCount - 1
                strHtml &= "<td align=" & m_Alignment & " width=" & aColPercentage(FieldNum + 1) & "bgcolor =" & m_GroupBkColor & " align=" & m_Alignment & ">" & HtmlText(oMaster.Fields(FieldNum).Value.ToString) & "</td>" & vbCrLf
            Next

            'Calculate the sum of columns achieved in SumFields Handler using aSumFields Collection
            For FieldNum = 1 To aSumFields.Count
                ' Totals are added before MoveNext, so the current row counts toward its own
                ' group. They are cleared only after that group's footer has been written.
                aGroupVal(aSumFieldsPos(FieldNum)) += oMaster.Fields(aSumFieldsPos(FieldNum)).Value
            Next

            oMaster.MoveNext()
            ' This looks ahead one row. The group footer below is written only when the next row's
            ' group value differs.
            GroupValEnd = CStr(oMaster.Fields(m_GroupField).Value)
            strHtml &= "</tr>" & vbCrLf

            'Quit if we reached the end of recordset
            If oMaster.EOF Then Exit Do

            'If we have a new group then close the old group and start a new one
            If GroupValEnd <> GroupValBegin Then
                lngCounter += 1
                GroupId = "Group" & ZeroPad(lngCounter.ToString, 6)
                strHtml &= "<td align=" & m_Alignment & " width=" & aColPercentage(1) & " bgcolor =" & m_GroupFooterBkColor & " align=" & m_Alignment & ">" & "Sum</td>" & vbCrLf

                'Will only show the fields selected in SumFields Method.  Others will not be shown
                For FieldNum = 1 To FieldsCount - 1
                    ' m_StrSumFields holds the positions found by SumFields, each followed by a
                    ' space.
                    If InStr(" " & m_StrSumFields, " " & FieldNum.ToString & " ") > 0 Then
                        strHtml &= "<td align=" & m_Alignment & " width=" & aColPercentage(FieldNum + 1) & " bgcolor =" & m_GroupFooterBkColor & " align=" & m_Alignment & ">" & aGroupVal(FieldNum).ToString & "</td>" & vbCrLf
                    Else
                        strHtml &= "<td align=" & m_Alignment & " width=" & aColPercentage(FieldNum + 1) & " bgcolor =" & m_GroupFooterBkColor & " align=" & m_Alignment & ">" & "</td>" & vbCrLf
                    End If
                Next
                strHtml &= "</tr>" & vbCrLf

                'Specific commands used to close the group bar
                strHtml &= "</table>" & vbCrLf
                'Add report separator if the corresponding property is set
                If m_PageBreak Then
                    strHtml &= "<table <tr height=17 style='page-break-before:always;height:12.75pt'></tr></table> " & vbCrLf
                End If

                'Redefine strHtml to specify the group header bar 
                strHtml &= "<p></p>"
                'Group bar for next group
                strHtml &= "<table border='0' cellpadding='0' cellspacing='0' style='border-collapse: collapse' bordercolor='#111111' width='100%' id='AutoNumber1' bgcolor='" & m_GroupBookMarkBkColor & "'>"
                strHtml += "<tr><td width='100%'><p align=" & m_Alignment & "><b><font color='" & m_GroupHeaderForeColor & "'><a name='" & GroupId & "'>" & HtmlText(GroupValEnd) & "</a></font></b></td></tr>"
                strHtml &= "</table>"
                strHtml &= "<p></p>"
                strHtml &= "<TABLE id=AutoNumber1 borderColor=#99ccff cellSpacing=" & TableCellSpacing & " cellPadding=" & TableCellPadding & " width='100%' border=" & TableBorder & " dir=" & m_Direction & " style='border-collapse: collapse'>"
                strHtml &= "<tr>" & vbCrLf

                'Init the caption
                For FieldNum = 0 To FieldsCount - 1
                    strHtml &= "<td align =" & m_Alignment & " width=" & aColPercentage(FieldNum + 1) & "bgcolor =" & m_GroupHeaderBkColor & " align=" & m_Alignment & ">" & aCaption(FieldNum + 1) & "</td>" & vbCrLf
                Next
                strHtml &= "</tr>" & vbCrLf

                'Reinit values for a new group
                For FieldNum = 0 To FieldsCount - 1
                    ' This clears the totals for the group that starts with the current row.
                    aGroupVal(FieldNum) = 0
                Next

            End If
        Loop

        ' This closes the last group, which the loop leaves through the EOF exit without writing a
        ' footer.
        strHtml &= "<td align=" & m_Alignment & " width=" & aColPercentage(1) & " bgcolor =" & m_GroupFooterBkColor & " align=" & m_Alignment & ">" & "Sum</td>" & vbCrLf
        'Will only show the fields selected in SumFields Method.  Others will not be shown
        For FieldNum = 1 To FieldsCount - 1
            If InStr(" " & m_StrSumFields, " " & FieldNum.ToString & " ") > 0 Then
                strHtml &= "<td align=" & m_Alignment & " width=" & aColPercentage(FieldNum + 1) & " bgcolor =" & m_GroupFooterBkColor & " align=" & m_Alignment & ">" & aGroupVal(FieldNum).ToString & "</td>" & vbCrLf
            Else
                strHtml &= "<td align=" & m_Alignment & " width=" & aColPercentage(FieldNum + 1) & " bgcolor =" & m_GroupFooterBkColor & " align=" & m_Alignment & ">" & "</td>" & vbCrLf
            End If
        Next
        strHtml &= "</tr>" & vbCrLf
        strHtml &= "</table>" & vbCrLf

        'Write the report footer in the HTML file
        strHtml &= FooterLines

        'Update the file with the contents
        FilePut(intFileNum, strHtml, 1, False)

        'Close the file and transfer it to the browser
        FileClose(intFileNum)

        'Display the file in Internet Explorer
        Shell(Mid(strTempPath, 1, 1) & ":\Program Files\Internet Explorer\IEXPLORE.EXE " & strFileName, AppWinStyle.MaximizedFocus, False)
    End Sub

    ''' <summary>
    ''' The alignment is taken at call time, so InitReport must be called first. Lines are inserted
    ''' as HTML without encoding.
    ''' </summary>
    Public Sub SetReportHeader(ByVal ParamArray str_Line() As String)
        'This routine sets the header of the report
        Dim s As String
        Dim strLine As String

        'Used to display the header text beside the matching logo image
        s &= "<div align=" & m_Alignment & "> " & vbCrLf

        'Write the header of the report in the string variable
        s = s & "<h3 align=" & m_Alignment & "><font color=" & m_HeaderLineForeColor & ">"

        For Each strLine In str_Line
            s &= strLine & "<br>"
        Next

        s &= "</font></h3>" & vbCrLf
        s &= "<p>&nbsp;</p></div>"

        HeaderLines = s
    End Sub

    ''' <summary>
    ''' Like SetReportHeader, this uses the alignment current at call time and does not encode the
    ''' lines.
    ''' </summary>
    Public Sub SetReportFooter(ByVal ParamArray str_Line() As String)
        'This routine sets the footer of the report
        Dim s As String
        Dim strLine As String

        s = s & "<h3 align=" & m_Alignment & "><font color=" & m_HeaderLineForeColor & ">"

        For Each strLine In str_Line
            s &= strLine & "<br>"
        Next

        s &= "</font></h3>" & vbCrLf
        s &= "<p>&nbsp;</p>"

        FooterLines = s
    End Sub

    ''' <summary>
    ''' Give one caption per field, in field order. PopulateReport reads aCaption(FieldNum + 1)
    ''' because Collection indexes start at 1. Repeated calls append.
    ''' </summary>
    Public Sub SetCaption(ByVal ParamArray str_Line() As String)
        'This routine sets the caption for the report columns.  It's better to set it than using the recordset or master table
        'captions to avoid database spet characters or make it less confusing
        Dim strLine As String
        For Each strLine In str_Line
            aCaption.Add(strLine)
        Next
    End Sub

End Class
