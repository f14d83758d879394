' Validates every file matching Tlog*.* in a chosen folder, checks each tab-separated record line
' by line, and lists each file as good or bad in the output box. The load handler reads a list of
' five-digit store numbers into arrExceptions, and CheckExceptions looks up the store number taken
' from each file name in that list. A store on the list skips the file-name store match and the
' orig_trans_date range check, and it also skips the date-age check. The validate handler stops a
' file at its first error, closes it, and then moves to the next file.
Option Explicit On

Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub cmdBrowseTlogPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBrowseTlogPath.Click
        ' Only an OK result changes the path, so cancelling the dialog keeps whatever path was
        ' already typed.
        If dialogBrowseFolder.ShowDialog() = Windows.Forms.DialogResult.OK Then
            txtTlogPath.Text = dialogBrowseFolder.SelectedPath
        End If

    End Sub

    Private Sub cmdExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExit.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Full path of the exceptions list, set in the load handler before ImportExceptions reads it.
    ''' </summary>
    Dim EXCEPTIONS As String
    ''' <summary>
    ''' Store numbers from the exceptions file, filled by ImportExceptions. It stays Nothing when
    ''' the file holds no store lines, and CheckExceptions then reports no exceptions.
    ''' </summary>
    Dim arrExceptions() As Long

    ''' <summary>
    ''' Walks the folder one file at a time, and one record at a time within each file. It tracks
    ''' the current transaction's header values and a running record count. The first failed check
    ''' sets strError and jumps to NextTlog, which closes the file, so the rest of that file is not
    ''' read.
    ''' </summary>
    Private Sub cmdValidate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdValidate.Click

        Dim strTlogPath As String
        Dim strTlog As String
        Dim hTlog As Long
        Dim strTlogRcd As String
        Dim lngTlogR As Long
        Dim strTlogRcdType As String
        Dim arrTlogRcd() As String
        Dim lngStore As Long
        Dim strDateTran As String
        Dim lngRecCount As Long
        Dim blnInvalidDate As Boolean
        Dim lngTranRcdR As Long
        Dim strError As String
        Dim strErrorAll As String
        Dim strMsg As String
        Dim strStoreX As String
        Dim strRegisterX As String
        Dim strTranX As String
        Dim lngHeaderR As Long
        Dim strStoreH As String
        Dim strRegisterH As String
        Dim strTranH As String
        Dim strDateTranH As String

        strTlogPath = txtTlogPath.Text
        txtOutput.Text = ""
        ' Repaints the form so the cleared output shows before the long file loop starts.
        Refresh()

        'Set field constants for TlogT
        ' These are the index positions in the array
        ' (which begin at 0).

        Dim DATETRAN As Long
        ' These indexes are used only on header records. Register 0 headers carry the record count
        ' at index 9, and other headers carry it at index 38.
        Dim RECCOUNTER_H As Long
        Dim RECCOUNTER_T As Long


        DATETRAN = 4            ' Transaction date
        RECCOUNTER_H = 9        ' Record counter (for headers of register 0)
        RECCOUNTER_T = 38       ' Record counter (for headers of other registers)

        ' Change to the correct drive and path.
        Try
            ' The later Dir, FileLen and FileOpen calls use bare file names, so they depend on
            ' this being the current directory.
            ChDir(strTlogPath)
        Catch ex As Exception When strTlogPath = ""
            strMsg = "You must enter or browse to a path " & vbCrLf & _
                "where the Tlogs can be found."
        Catch ex As Exception
            strMsg = "Invalid Tlog Path."
        End Try
        ' strMsg is set only by the catch blocks. An empty value therefore means the directory
        ' change succeeded.
        If Not strMsg = "" Then
            MsgBox(strMsg, MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' Get the first tlog.
        strTlog = Dir("Tlog*.*")

        ' Make sure a tlog was found.
        If strTlog = "" Then
            MsgBox("No Tlogs Found.", MsgBoxStyle.Critical)
            Exit Sub
        End If

        ' Do while there are files matching the tlog*.* pattern.
        Do Until strTlog = ""

            ' Check for a zero-length tlog.
            If FileLen(strTlog) = 0 Then
                ' An empty file is reported as bad without being opened, and lngTlogR keeps its
                ' value from the previous file.
                strError = "File is empty."
            Else

                ' Extract the store number from the tlog file name.
                lngStore = Mid(strTlog, 5, 5)

                ' Open the file.
                Try
                    ' FreeFile returns a file number not in use, which all later reads and
                    ' FileClose use.
                    hTlog = FreeFile()
                    FileOpen(hTlog, strTlog, OpenMode.Input)
                Catch ex As Exception
                    strMsg = "Error Opening " & strTlog & "."
                End Try
                If Not strMsg = "" Then
                    MsgBox(strMsg, MsgBoxStyle.Critical)
                    Exit Sub
                End If

                ' Read each record and validate it.
                lngTlogR = 0
                ' lngTranRcdR counts the records in the current transaction, including its header.
                ' Zero means no transaction is open.
                lngTranRcdR = 0
                Do Until EOF(hTlog)

                    lngTlogR = lngTlogR + 1
                    strTlogRcd = LineInput(hTlog)
                    ' Fields are split on tabs, and index 0 is the two-digit record type.
                    arrTlogRcd = Split(strTlogRcd, vbTab)
                    strTlogRcdType = arrTlogRcd(0)

                    ' Validate record type.
                    If Not IsNumeric(strTlogRcdType) Or Not Len(strTlogRcdType) = 2 Then
                        strError = "Invalid record type '" & strTlogRcdType _
                            & "' at record #" & lngTlogR & "."
                        GoTo NextTlog
                    End If

                    ' Make sure we have a valid field count.
                    If UBound(arrTlogRcd) < DATETRAN Then
                        strError = "Record #" & lngTlogR & " is corrupt."
                        GoTo NextTlog
                    End If

                    ' Validate store number.
                    If Not IsNumeric(arrTlogRcd(1)) Or arrTlogRcd(1) = "0" Then
                        strError = "Invalid store number '" & arrTlogRcd(1) _
                            & "' at record #" & lngTlogR & "."
                        GoTo NextTlog
                    End If

                    ' Validate register number.
                    If Not IsNumeric(arrTlogRcd(2)) Then
                        strError = "Invalid register number '" & arrTlogRcd(2) _
                            & "' at record #" & lngTlogR & "."
                        GoTo NextTlog
                    End If

                    ' Validate transaction number.
                    If Not IsNumeric(arrTlogRcd(3)) Or arrTlogRcd(3) = "0" Then
                        strError = "Invalid transaction number '" & arrTlogRcd(3) _
                            & "' at record #" & lngTlogR & "."
                        GoTo NextTlog
                    End If

                    ' Validate date.
                    blnInvalidDate = False
                    strDateTran = arrTlogRcd(DATETRAN)
                    ' The value must parse as a date and also match the fixed 19-character shape
                    ' yyyy-MM-dd HH:mm:ss. The dashes must sit at positions 5 and 8, the space at
                    ' 11, and the colons at 14 and 17, counting from 1.
                    If Not IsDate(strDateTran) Then
                        blnInvalidDate = True
                    ElseIf Not Len(strDateTran) = 19 Then
                        blnInvalidDate = True
                    ElseIf Not Mid(strDateTran, 5, 1) = "-" _
                            Or Not Mid(strDateTran, 8, 1) = "-" _
                            Or Not Mid(strDateTran, 11, 1) = " " _
                            Or Not Mid(strDateTran, 14, 1) = ":" _
                            Or Not Mid(strDateTran, 17, 1) = ":" Then
                        blnInvalidDate = True
                    End If
                    If blnInvalidDate Then
                        strError = "Invalid transaction date '" & strDateTran _
                            & "' at record #" & lngTlogR & "."
                        GoTo NextTlog
                    End If

                    'PB 24049 - Make sure date isn't too old. Send back only if ~14 days old.
                    If Not CheckExceptions(lngStore) And chkSuppressTooOldDateValidation.Checked = False Then
                        ' The cutoff is midnight 14 days before today, so any time on that day
                        ' still passes.
                        If CDate(strDateTran) < Now.Date.AddDays(-14) Then
                            strError = "Transaction date '" & strDateTran & "' is too old at record #" & lngTlogR & "."
                            GoTo NextTlog
                        End If
                    End If

                    ' Check for proper header/trailer sequence.
                    Select Case strTlogRcdType
                        ' The Case values are compared as text, so the type "10" matches 10.
                        Case 10  ' Header record
                            ' A new header while a transaction is still open means the previous
                            ' transaction never got its trailer.
                            If lngTranRcdR > 0 Then
                                strError = "Unexpected transaction header at record #" & lngTlogR & "."
                                GoTo NextTlog
                            End If
                            If Not CheckExceptions(lngStore) Then
                                strStoreH = arrTlogRcd(1)
                                ' The text field is compared with the Long store number from the
                                ' file name, so "00123" and 123 match.
                                If Not strStoreH = lngStore Then
                                    strError = "Store number " & strStoreH _
                                        & " at record #" & lngTlogR _
                                        & " does not match store number " _
                                        & lngStore & " found in filename."
                                    GoTo NextTlog
                                End If
                            Else
                                strStoreH = arrTlogRcd(1)
                            End If
                            lngHeaderR = lngTlogR
                            strRegisterH = arrTlogRcd(2)
                            strTranH = arrTlogRcd(3)
                            strDateTranH = arrTlogRcd(DATETRAN)
                            ' The register text is compared with the number 0, so it is converted
                            ' to a number first, and "00" also counts as register 0.
                            If strRegisterH = 0 Then
                                If UBound(arrTlogRcd) < RECCOUNTER_H Then
                                    strError = "Record #" & lngTlogR & " is corrupt."
                                    GoTo NextTlog
                                End If
                                If Not IsNumeric(arrTlogRcd(RECCOUNTER_H)) _
                                        Or arrTlogRcd(RECCOUNTER_H) = "0" Then
                                    strError = "Invalid record count '" & arrTlogRcd(RECCOUNTER_H) _
                                        & "' at record #" & lngTlogR & "."
                                    GoTo NextTlog
                                End If
                                ' lngRecCount is the expected total for the transaction, with the
                                ' header and trailer included. Detail and trailer records are
                                ' counted against it.
                                lngRecCount = arrTlogRcd(RECCOUNTER_H)

                            Else
                                ' This bound also makes index 13 safe to read below.
                                If UBound(arrTlogRcd) < RECCOUNTER_T Then
                                    strError = "Record #" & lngTlogR & " is corrupt."
                                    GoTo NextTlog
                                End If
                                If Not IsNumeric(arrTlogRcd(RECCOUNTER_T)) _
                                        Or arrTlogRcd(RECCOUNTER_T) = "0" Then
                                    strError = "Invalid record count '" & arrTlogRcd(RECCOUNTER_T) _
                                        & "' at record #" & lngTlogR & "."
                                    GoTo NextTlog
                                End If
                                If Not CheckExceptions(lngStore) Then
                                    'PB 24050 - Make sure orig_trans_date year isn't too far in the past or future
                                    'in case it's year 1900, 2015, etc.
                                    Dim dtOrigTransDate As DateTime
                                    If Not String.IsNullOrEmpty(arrTlogRcd(13)) Then
                                        ' The date must fall within 20 years either side of the
                                        ' current moment. An empty field skips the check.
                                        If Date.TryParse(arrTlogRcd(13), dtOrigTransDate) Then
                                            If dtOrigTransDate < DateTime.Now.AddYears(-20) Then
                                                strError = "Orig_trans_date '" & arrTlogRcd(13) & "' is too long ago at record #" & lngTlogR & "."
                                                GoTo NextTlog
                                            End If

                                            If dtOrigTransDate > DateTime.Now.AddYears(20) Then
                                                strError = "Orig_trans_date '" & arrTlogRcd(13) & "' is too far in the future at record #" & lngTlogR & "."
                                                GoTo NextTlog
                                            End If
                                        Else
                                            strError = "Invalid orig_trans_date '" & arrTlogRcd(13) & "' at record #" & lngTlogR & "."
                                            GoTo NextTlog
                                        End If
                                    End If
                                End If
                                lngRecCount = arrTlogRcd(RECCOUNTER_T)
                            End If
                            ' The header is the first counted record of the new transaction.
                            lngTranRcdR = 1

                        Case 99  ' Trailer record
                            ' The trailer must bring the count exactly to lngRecCount. For
                            ' example, with a count of 4, the sequence header (1), detail (2),
                            ' detail (3), trailer (4) passes, but a trailer at 3 fails.
                            lngTranRcdR = lngTranRcdR + 1
                            If lngTranRcdR <> lngRecCount Then
                                strError = "Unexpected transaction trailer at record #" _
                                    & lngTlogR & " for transaction header at record #" _
                                    & lngHeaderR & "."
                                GoTo NextTlog
                            End If
                            ' Resetting to zero closes the transaction, so the next record must be
                            ' a header.
                            lngTranRcdR = 0

                        Case Else
                            If lngTranRcdR = 0 Then
                                strError = "Expected transaction header at record #" & lngTlogR & "."
                                GoTo NextTlog
                            End If
                            lngTranRcdR = lngTranRcdR + 1
                            ' Reaching the expected count on a non-trailer record means the record
                            ' that should have been the trailer is something else.
                            If lngTranRcdR = lngRecCount Then
                                strError = "Expected transaction trailer at record #" _
                                    & lngTlogR & " for transaction header at record #" _
                                    & lngHeaderR & "."
                                GoTo NextTlog
                            End If
                    End Select

                    ' Validate header and trailer fields.
                    Select Case strTlogRcdType
                        Case 10
                            ' Skip header fields.

                        Case Else
                            ' Compare store number, register, tran and date to header values.
                            strStoreX = arrTlogRcd(1)
                            If Not strStoreX = strStoreH Then
                                strError = "Store number " & strStoreX _
                                    & " at record #" & lngTlogR _
                                    & " does not match store number " _
                                    & strStoreH & " at header record #" _
                                    & lngHeaderR & "."
                                GoTo NextTlog
                            End If
                            strRegisterX = arrTlogRcd(2)
                            If Not strRegisterX = strRegisterH Then
                                strError = "Register number " & strRegisterX _
                                    & " at record #" & lngTlogR _
                                    & " does not match register number " _
                                    & strRegisterH & " at header record #" _
                                    & lngHeaderR & "."
                                GoTo NextTlog
                            End If
                            strTranX = arrTlogRcd(3)
                            If Not strTranX = strTranH Then
                                strError = "Transaction number " & strTranX _
                                    & " at record #" & lngTlogR _
                                    & " does not match transaction number " _
                                    & strTranH & " at header record #" _
                                    & lngHeaderR & "."
                                GoTo NextTlog
                            End If
                            If Not strDateTran = strDateTranH Then
                                strError = "Transaction date " & strDateTran _
                                    & " at record #" & lngTlogR _
                                    & " does not match transaction date " _
                                    & strDateTranH & " at header record #" _
                                    & lngHeaderR & "."
                                GoTo NextTlog
                            End If
                    End Select

                    'PB 81 - Make sure that any SKUs are numeric. This is for tlogs.ssi
                    'transactions. We only use their SKUs, and we parse them as longs.
                    Select Case strTlogRcdType
                        ' Type 30 records must have at least seven fields. An empty SKU at index 6
                        ' is allowed, and any other value must parse as a Long.
                        Case 30
                            If UBound(arrTlogRcd) < 6 Then
                                strError = "Record #" & lngTlogR & " is corrupt."
                                GoTo NextTlog
                            End If
                            Dim strSKU As String = arrTlogRcd(6)
                            If Not String.IsNullOrEmpty(strSKU) Then
                                Dim lngSKU As Long = 0
                                If Not Long.TryParse(strSKU, lngSKU) Then
                                    strError = "The SKU value '" & strSKU & "' at record #" & lngTlogR & " is not numeric."
                                    GoTo NextTlog
                                End If
                            End If
                    End Select
                Loop

                ' This check runs only when the loop reached end of file, because a GoTo jumps
                ' past it. It looks at the type of the last record read, so a file that stops
                ' mid-transaction is flagged.
                If strTlogRcdType <> 99 Then
                    strError = "Expected transaction trailer before end-of-file."
                End If

NextTlog:
                ' Both the error exits and the normal end of file pass through here, so the file
                ' is closed either way.
                FileClose(hTlog)
            End If

            ' Report results.
            If Not strError = "" Then
                ' strError is cleared after reporting, so the next file starts with no error. A
                ' good file's line shows how many records were read.
                strErrorAll = strErrorAll + "*** Bad Tlog '" & strTlog & "' " & strError + vbCrLf
                strError = ""
            Else
                strErrorAll = strErrorAll + "*** Good Tlog '" & strTlog & "' (" & lngTlogR & ")" + vbCrLf
            End If

            ' The output box is rewritten after each file so results appear as the scan goes on.
            txtOutput.Text = strErrorAll
            Refresh()

            ' Get the next tlog.
            strTlog = Dir()
        Loop

    End Sub

    Private Sub btnTlogT_Bad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTlogT_Bad.Click
        ' Presets the path box to a fixed share folder for one click.
        txtTlogPath.Text = "\\fileserver.example\retail\POS\Polling\Poll\TlogT\Bad"
    End Sub

    Private Sub btnRecoverT_Bad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRecoverT_Bad.Click
        txtTlogPath.Text = "\\fileserver.example\retail\POS\Polling\Data\RecoverT\Bad"
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The path must be set before ImportExceptions opens it. If the list cannot be read or
        ' holds a bad line, the import closes the form.
        EXCEPTIONS = "\\fileserver.example\retail\POS\Polling\Poll\Bin\ValidateTlogsT_Exceptions.txt"
        ImportExceptions()
    End Sub

    Private Sub Form1_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        With txtOutput
            ' Keeps the output box following the form's size, with fixed margins on the width and
            ' height.
            .Width = Me.Width - 24
            .Height = Me.Height - 152
        End With
    End Sub

    ''' <summary>
    ''' Reads the exceptions file one line at a time. Lines starting with a semicolon are skipped as
    ''' comments, and every other line must be exactly five numeric characters. Any bad line shows
    ''' an error and closes the form.
    ''' </summary>
    Public Sub ImportExceptions()

        Dim strExceptionRcd As String
        Dim hFile As Long
        Dim lngCounter As Long
        Dim strError As String = ""

        ' Read the exceptions file into a one-dimensional array.
        Try
            hFile = FreeFile()
            FileOpen(hFile, EXCEPTIONS, OpenMode.Input)
        Catch ex As Exception
            strError = "Error Opening " & EXCEPTIONS & "."
        End Try

        If Not strError = "" Then
            MsgBox(strError, MsgBoxStyle.Critical)
            Me.Close()
            Exit Sub
        End If

        lngCounter = 0

        Do Until EOF(hFile) = True
            strExceptionRcd = LineInput(hFile)
            ' Using Mid instead of indexing means an empty line simply fails this test and reaches
            ' the length check.
            If Mid(strExceptionRcd, 1, 1) = ";" Then
                GoTo NextRecord
            End If
            If Not Len(strExceptionRcd) = 5 Or Not IsNumeric(strExceptionRcd) Then
                strError = "Invalid Store #'" & strExceptionRcd & "' found in the Exceptions File."
                MsgBox(strError, MsgBoxStyle.Critical)
                FileClose(hFile)
                Me.Close()
                Exit Sub
            End If
            ' The array grows by one slot per accepted store, and ReDim Preserve keeps the stores
            ' already stored. The five-character text is converted to a Long on assignment.
            ReDim Preserve arrExceptions(lngCounter)
            arrExceptions(lngCounter) = strExceptionRcd
            lngCounter = lngCounter + 1
NextRecord:
        Loop

        FileClose(hFile)

    End Sub

    ''' <summary>
    ''' Does a linear search of arrExceptions. It returns True at the first entry equal to the given
    ''' store number, and False when the list is empty or has no match.
    ''' </summary>
    Public Function CheckExceptions(ByVal lngStore As Long) As Boolean

        ' Set the initial value.
        CheckExceptions = False

        If arrExceptions Is Nothing Then
            Exit Function
        End If

        Dim counter As Integer
        For counter = 0 To UBound(arrExceptions)
            ' Both sides are numbers here, so leading zeros from the file or the file name do not
            ' affect the match.
            If arrExceptions(counter) = lngStore Then
                CheckExceptions = True
                Exit For
            End If
        Next

    End Function

End Class
