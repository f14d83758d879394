Option Explicit On

''' <summary>
''' Drives Form1 as the program shows it: its Load reads the exempt stores from the stand-in share
''' (run through stubs/fileserver.sh), and each test validates Tlogs that it writes to a folder of
''' its own. Validate changes the process's current directory, so the tests stay in this one class.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ' Thirteen days back is inside the 14-day window; one second before midnight 14 days back is
    ' the newest date that is too old.
    Shared ReadOnly D As String = Now.Date.AddDays(-13).ToString("yyyy-MM-dd HH:mm:ss")
    Shared ReadOnly OLD As String = Now.Date.AddDays(-14).AddSeconds(-1).ToString("yyyy-MM-dd HH:mm:ss")

    Private ReadOnly form As New Form1
    Private ReadOnly strFolder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())

    Public Sub New()
        Directory.CreateDirectory(strFolder)
        Assert.Null(CloseMessageBox(AddressOf form.Show))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Directory.Delete(strFolder, True)
    End Sub

    ' Runs the action and closes the message box it shows, if any. Returns that box's text.
    Private Function CloseMessageBox(ByVal action As Action) As String
        Dim strShown As String = Nothing
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     Dim box As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f IsNot form)
                                     If box IsNot Nothing Then
                                         ' Mono's message box is a form that keeps its text in this field.
                                         strShown = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(box)
                                         box.Close()
                                     End If
                                 End Sub
            tmr.Start()
            action()
        End Using
        Return strShown
    End Function

    Private Function Click(ByVal strButton As String) As String
        Return CloseMessageBox(AddressOf CType(form.Controls(strButton), Button).PerformClick)
    End Function

    ' Validates the folder and returns the Output lines, sorted, since Dir returns files unsorted.
    Private Function Validate(ByVal strPath As String) As String()
        form.Controls("txtTlogPath").Text = strPath
        Assert.Null(Click("cmdValidate"))
        Dim arrLines() As String = Split(form.Controls("txtOutput").Text, vbCrLf)
        Array.Sort(arrLines)
        Return arrLines
    End Function

    Private Sub WriteTlog(ByVal strName As String, ByVal ParamArray arrRecords() As String)
        File.WriteAllText(Path.Combine(strFolder, strName), String.Join(vbCrLf, arrRecords))
    End Sub

    Private Shared Function R(ByVal ParamArray arrFields() As String) As String
        Return String.Join(vbTab, arrFields)
    End Function

    ' A record of store 00101, register 0, transaction 1, dated D, with any further fields.
    Private Shared Function Rec(ByVal strType As String, ByVal ParamArray arrMore() As String) As String
        Return R({strType, "00101", "0", "1", D}.Concat(arrMore).ToArray())
    End Function

    ' A header for register 0, which carries its record count in field 9.
    Private Shared Function Header(ByVal strCount As String) As String
        Return Rec("10", "", "", "", "", strCount)
    End Function

    ' A header for register 2, which carries orig_trans_date in field 13 and its count in field 38.
    Private Shared Function LongHeader(ByVal strOrig As String, ByVal strCount As String) As String
        Return R("10", "00101", "2", "1", D) & StrDup(9, vbTab) & strOrig & StrDup(25, vbTab) & strCount
    End Function

    <Fact>
    Public Sub Validate_ListsGoodTlogWithRecordCountAndBadTlogWithFirstError()
        WriteTlog("Tlog00101.001", Header("4"), Rec("20"), Rec("30", "", "4400123"), Rec("99"))
        WriteTlog("Tlog00101.002", Header("3"), Rec("30", "", "44A0123"), Rec("20"))

        Assert.Equal({"",
                      "*** Bad Tlog 'Tlog00101.002' The SKU value '44A0123' at record #2 is not numeric.",
                      "*** Good Tlog 'Tlog00101.001' (4)"}, Validate(strFolder))
    End Sub

    <Fact>
    Public Sub Start_ReadsExemptStoresThatSkipDateFileNameAndOrigDateRules()
        ' 20417 is listed on the stand-in share. Its header names store 00417 on register 3, with
        ' a bad orig_trans_date, and all its dates are too old. A header that is short of the
        ' count in field 38 is still corrupt.
        WriteTlog("Tlog20417.001", R("10", "00417", "3", "5", OLD) & StrDup(9, vbTab) & "someday" & StrDup(25, vbTab) & "3",
                  R("20", "00417", "3", "5", OLD), R("99", "00417", "3", "5", OLD))
        WriteTlog("Tlog20417.002", R("10", "00417", "3", "6", OLD), R("99", "00417", "3", "6", OLD))

        Assert.Equal({"", "*** Bad Tlog 'Tlog20417.002' Record #1 is corrupt.", "*** Good Tlog 'Tlog20417.001' (3)"}, Validate(strFolder))
    End Sub

    <Fact>
    Public Sub SuppressCheckbox_SkipsTheTooOldRule()
        WriteTlog("Tlog00101.001", R("10", "00101", "0", "1", OLD, "", "", "", "", "2"), R("99", "00101", "0", "1", OLD))

        Assert.Equal({"", "*** Bad Tlog 'Tlog00101.001' Transaction date '" & OLD & "' is too old at record #1."}, Validate(strFolder))
        CType(form.Controls("chkSuppressTooOldDateValidation"), CheckBox).Checked = True
        Assert.Equal({"", "*** Good Tlog 'Tlog00101.001' (2)"}, Validate(strFolder))
    End Sub

    <Theory>
    <InlineData("btnTlogT_Bad", "\\fileserver.example\retail\POS\Polling\Poll\TlogT\Bad")>
    <InlineData("btnRecoverT_Bad", "\\fileserver.example\retail\POS\Polling\Data\RecoverT\Bad")>
    Public Sub QuickPickButtons_PutTheShareFolderIntoTlogPath(ByVal strButton As String, ByVal strPath As String)
        Assert.Null(Click(strButton))

        Assert.Equal(strPath, form.Controls("txtTlogPath").Text)
        Assert.Contains(Validate(strPath), Function(l) l.StartsWith("*** Good Tlog"))
    End Sub

    <Fact>
    Public Sub Exit_ClosesTheWindow()
        Assert.Null(Click("cmdExit"))

        Assert.True(form.IsDisposed)
    End Sub

    <Fact>
    Public Sub Resize_OutputFollowsTheWindow()
        form.Size = New Drawing.Size(600, 500)

        Assert.Equal(New Drawing.Size(576, 348), form.Controls("txtOutput").Size)
    End Sub

    <Theory>
    <InlineData("", "You must enter or browse to a path " & vbCrLf & "where the Tlogs can be found.")>
    <InlineData("missing", "Invalid Tlog Path.")>
    <InlineData(".", "No Tlogs Found.")>
    Public Sub Validate_ReportsAPathWithoutTlogsInAMessageBox(ByVal strSubFolder As String, ByVal strMessage As String)
        form.Controls("txtTlogPath").Text = If(strSubFolder = "", "", Path.Combine(strFolder, strSubFolder))

        Assert.Equal(strMessage, Click("cmdValidate"))
        Assert.Equal("", form.Controls("txtOutput").Text)
    End Sub

    Public Shared ReadOnly Property Rules As New TheoryData(Of String(), String) From {
        {{R("1A", "00101", "0", "1", D)}, "Invalid record type '1A' at record #1."},
        {{R("10", "00101", "0", "1")}, "Record #1 is corrupt."},
        {{R("10", "0", "0", "1", D)}, "Invalid store number '0' at record #1."},
        {{R("10", "00101", "X", "1", D)}, "Invalid register number 'X' at record #1."},
        {{R("10", "00101", "0", "0", D)}, "Invalid transaction number '0' at record #1."},
        {{R("10", "00101", "0", "1", "yesterday")}, "Invalid transaction date 'yesterday' at record #1."},
        {{R("10", "00101", "0", "1", D.Replace("-", "/"))}, "Invalid transaction date '" & D.Replace("-", "/") & "' at record #1."},
        {{Header("3"), Header("3")}, "Unexpected transaction header at record #2."},
        {{R("10", "00102", "0", "1", D, "", "", "", "", "2")}, "Store number 00102 at record #1 does not match store number 101 found in filename."},
        {{Rec("10", "", "", "")}, "Record #1 is corrupt."},
        {{Header("0")}, "Invalid record count '0' at record #1."},
        {{R("10", "00101", "2", "1", D, "", "", "", "", "3")}, "Record #1 is corrupt."},
        {{LongHeader("", "X")}, "Invalid record count 'X' at record #1."},
        {{LongHeader(Now.AddYears(-21).ToString("yyyy-MM-dd"), "2")}, "Orig_trans_date '" & Now.AddYears(-21).ToString("yyyy-MM-dd") & "' is too long ago at record #1."},
        {{LongHeader(Now.AddYears(21).ToString("yyyy-MM-dd"), "2")}, "Orig_trans_date '" & Now.AddYears(21).ToString("yyyy-MM-dd") & "' is too far in the future at record #1."},
        {{LongHeader("someday", "2")}, "Invalid orig_trans_date 'someday' at record #1."},
        {{Header("4"), Rec("20"), Rec("99")}, "Unexpected transaction trailer at record #3 for transaction header at record #1."},
        {{Rec("20")}, "Expected transaction header at record #1."},
        {{Header("3"), Rec("30", "")}, "Record #2 is corrupt."},
        {{Header("2"), Rec("20")}, "Expected transaction trailer at record #2 for transaction header at record #1."},
        {{Header("3"), R("20", "101", "0", "1", D)}, "Store number 101 at record #2 does not match store number 00101 at header record #1."},
        {{Header("3"), R("20", "00101", "1", "1", D)}, "Register number 1 at record #2 does not match register number 0 at header record #1."},
        {{Header("3"), R("20", "00101", "0", "2", D)}, "Transaction number 2 at record #2 does not match transaction number 1 at header record #1."},
        {{Header("3"), R("20", "00101", "0", "1", D.Replace("00:00:00", "01:00:00"))}, "Transaction date " & D.Replace("00:00:00", "01:00:00") & " at record #2 does not match transaction date " & D & " at header record #1."},
        {{Header("3"), Rec("20")}, "Expected transaction trailer before end-of-file."},
        {{}, "File is empty."}
    }

    <Theory>
    <MemberData(NameOf(Rules))>
    Public Sub Validate_ReportsTheBrokenRule(ByVal arrRecords() As String, ByVal strError As String)
        WriteTlog("Tlog00101.001", arrRecords)

        Assert.Equal({"", "*** Bad Tlog 'Tlog00101.001' " & strError}, Validate(strFolder))
    End Sub

End Class
