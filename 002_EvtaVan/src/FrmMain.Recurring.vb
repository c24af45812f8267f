' Turns stored recurring-transaction templates into register entries, one for each due period, and
' lets the user edit a template and re-run that posting. Execute_Recurring reads every template
' whose ExecutedUpTo has been reached, then works out the due dates for each one from its
' Periodicity code. SqlPeriodicitySplit decodes that code. Each missing date gets an entry inside
' its own transaction, and afterwards the template's ExecutedUpTo is moved forward and checked
' against its end date. Edit_Recurring_Template writes the edited template back and calls
' Execute_Recurring, which reports through the form-level Added flag whether the register and
' journal must be reloaded.
Imports System.Data.SqlServerCe
Imports System.Drawing.Color
Imports EvtaVan.SortFn
Imports Microsoft.WindowsCE.Forms
Imports DalneRio.EVRAFEN.Controls
Imports DalneRio.EVRAFEN.Controls.CustomizedGrid
Imports DalneRio.EVRAFEN.Controls.GridExtensions
Imports DalneRio.DateTimePickerControl
Imports EvtaVan.EVRAFEN
Imports EvtaVan.EVRAFEN.Utilities

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every query here opens and closes Connection.CnSQL itself, so the method must be called
    ''' while that connection is closed.
    ''' </summary>
    Private Sub Execute_Recurring()
        Dim cmd As SqlCeCommand
        Dim reader As SqlCeDataReader
        Dim recs() As RecurringTransaction
        Dim nrecs As Integer = 0
        Dim i As Integer

        Dim dates() As Date
        Dim Times As Integer
        Dim X As Integer
        Dim updat As Boolean

        Dim erText As String

        ' Added is read by callers after this method returns, so it is cleared before any work and
        ' set only by a committed posting.
        Added = False
        Cursor.Current = Cursors.WaitCursor
        Dim trans As SqlCeTransaction

        Try
            Connection.CnSQL.Open()
            'Создаём строку для получения списка полей
            erText = "SELECT * FROM TblRecurrings WHERE ExecutedUpTo <= CONVERT(DATETIME, '" & Now().ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "')"
            ' Only the date part of today is written, so the text is read as midnight. The
            ' MM/dd/yy text is formatted with the invariant culture, so it does not depend on the
            ' device's regional settings.
            cmd = New SqlCeCommand(erText, Connection.CnSQL)
            reader = cmd.ExecuteReader()
            While reader.Read
                nrecs = nrecs + 1
                ' ReDim recs(nrecs) makes nrecs + 1 slots, and the last one always stays empty.
                ' This is why the outer loop below stops at UBound(recs) - 1.
                ReDim Preserve recs(nrecs)

                recs(nrecs - 1).RecID = reader("RecID")
                recs(nrecs - 1).RecTransactionTypeID = reader("RecTransactionTypeID")
                recs(nrecs - 1).Periodicity = reader("Periodicity")
                recs(nrecs - 1).DebetID = reader("DebetID")
                recs(nrecs - 1).CreditID = reader("CreditID")
                recs(nrecs - 1).Starts = reader("Starts")
                recs(nrecs - 1).Ends = reader("Ends")

                ' When BoolValue is True, the stored amount is kept as a string with a leading
                ' minus sign. Every SQL statement below uses this string inside CONVERT(MONEY,
                ' ...).
                If NumberToNumbTxtBox(reader("Amount")).BoolValue = True Then
                    recs(nrecs - 1).Amount = "-" & NumberToNumbTxtBox(reader("Amount")).Value
                Else
                    recs(nrecs - 1).Amount = NumberToNumbTxtBox(reader("Amount")).Value
                End If

                recs(nrecs - 1).ExecutedUpTo = reader("ExecutedUpTo")                ' дата последнего выполнения регулярной операции
            End While
            reader.Close()
            cmd.Dispose()
        Catch ex As SqlCeException
            MessageBox.Show("SQL: " & ex.Message)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            If reader IsNot Nothing Then reader.Close()
            If cmd IsNot Nothing Then cmd.Dispose()
            Connection.CnSQL.Close()
        End Try

        ' nrecs is also 0 when the first query threw, so a failed read ends here after restoring
        ' the cursor.
        If nrecs = 0 Then
            Cursor.Current = Cursors.Default
            Exit Sub
        End If

        'Look through array of Recurring transactions
        For i = 0 To UBound(recs) - 1
            Dim regFromD As Date               ' - дата начала регулярной операции
            Dim rEndT As Date                 ' - дата завершения регулярной операции
            Dim regLastD As Date               ' - дата последнего выполнения регулярной операции
            Dim Units As String                ' - единицы периодичности (Units)
            Dim NumberOf As Integer             ' - величина периодичности (NumberOf)
            Dim toDate As Date                 ' - текущая дата
            regFromD = recs(i).Starts
            rEndT = recs(i).Ends
            regLastD = recs(i).ExecutedUpTo
            ' The Periodicity value is passed to SqlPeriodicitySplit as a string. Units selects
            ' one of the four Case branches below, and NumberOf is the step size in those units.
            Units = SqlPeriodicitySplit(recs(i).Periodicity).Units
            NumberOf = SqlPeriodicitySplit(recs(i).Periodicity).NumberOf
            'If End day after today - run untill Now()
            'If End day before today - run untill End
            If rEndT > Now() Then
                ' toDate keeps the current time of day. A step dated today at midnight is
                ' therefore still on or before it.
                toDate = Now()
            Else
                toDate = rEndT
            End If

            Select Case Units
                Case "Days"
                    ' Example: last run 10 Jan, today 14 Jan, every 2 days. DateDiff gives 4, 4 \
                    ' 2 = 2, and the dates are 10, 12 and 14 Jan.
                    Times = DateDiff(DateInterval.Day, regLastD, toDate)
                Case "Weeks"
                    ' WeekOfYear counts calendar week boundaries crossed, not whole 7-day spans,
                    ' so, as with months and years, the last step below can fall one period after
                    ' toDate; it is dropped there.
                    Times = DateDiff(DateInterval.WeekOfYear, regLastD, toDate)
                Case "Months"
                    Times = DateDiff(DateInterval.Month, regLastD, toDate)
                Case "Years"
                    Times = DateDiff(DateInterval.Year, regLastD, toDate)
            End Select

            ' The array is sized before Times is divided by NumberOf, so it is never smaller than
            ' the steps filled below.
            ReDim Preserve dates(Times + 1)

            Dim tmpdate As Date                ' - дата следующего выполнения регулярной операции (в цикле переменная)
            ' dates(0) is the date already reached, not a new one. The duplicate check below
            ' normally finds it posted and skips it, although a freshly edited template can still
            ' have it posted here.
            tmpdate = regLastD
            ' Example: last run 1 Jan, toDate 15 Mar, every 2 months. DateDiff gives 2, and 2 \ 2
            ' = 1, so dates holds 1 Jan and 1 Mar. NumberOf must be at least 1 here.
            Times = Times \ NumberOf

            'заполняем массив даты
            For X = 0 To Times
                'Если шаг не первый
                If X <> 0 Then
                    Select Case Units
                        Case "Days"
                            tmpdate = tmpdate.AddDays(NumberOf)
                        Case "Weeks"
                            tmpdate = tmpdate.AddDays(NumberOf * 7)
                        Case "Months"
                            ' Each step adds to the previous result, so a month-end clamp carries
                            ' forward. In a non-leap year, 31 Jan steps to 28 Feb and then to 28
                            ' Mar.
                            tmpdate = tmpdate.AddMonths(NumberOf)
                        Case "Years"
                            tmpdate = tmpdate.AddYears(NumberOf)
                    End Select

                End If
                dates(X) = tmpdate

            Next
            ' A last step after toDate is left for the first start on or after its date.
            If Times > 0 AndAlso dates(Times) > toDate Then Times = Times - 1

            'проверяем наличие записи и добавляем регулярку
            For X = 0 To Times
                ' Each date gets its own connection session and transaction. A failure therefore
                ' undoes only that date's rows, and dates committed earlier are kept.
                Connection.CnSQL.Open()
                trans = Connection.CnSQL.BeginTransaction         'Начинаем транзакцию
                cmd = New SqlCeCommand
                cmd.Connection = Connection.CnSQL
                cmd.Transaction = trans

                'try to add new record
                Try
                    Dim recurrID As Integer = 0
                    ' A register row with the same RecurringID and date means this step is already
                    ' posted. The rows are counted so that such a step is skipped.
                    erText = "SELECT RecurringID FROM TblRegister WHERE RecurringID = " & recs(i).RecID & " AND Dte = CONVERT(DATETIME, '" & dates(X).ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "')"
                    cmd.CommandText = erText
                    reader = cmd.ExecuteReader()
                    While reader.Read
                        recurrID = recurrID + 1
                    End While
                    reader.Close()
                    If recurrID > 0 Then
                        ' Exit Try leaves without Commit and without setting Added. Up to this
                        ' point the transaction has only read.
                        Exit Try            'Если такая запись уже есть в БД - выходим из попытки
                    End If
                    'если записи нет - добавляем её в БД
                    If recs(i).CreditID = 0 Then
                        ' CreditID 0 marks a plain entry. A single row is posted to DebetID with
                        ' the signed amount and TransferID 0.
                        erText = "INSERT INTO TblRegister (Dte, TransactionType, FldSum, AccountID, TransferID, RecurringID) VALUES (CONVERT(DATETIME, '" & dates(X).ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "'), " & recs(i).RecTransactionTypeID & ", CONVERT(MONEY, '" & recs(i).Amount & "'), " & recs(i).DebetID & ", 0, " & recs(i).RecID & ")"
                        cmd.CommandText = erText
                        cmd.ExecuteNonQuery()
                    Else        'Если перевод
                        Dim transfID As Integer = 0                 'ID регистра, которым перевод проводился ранее
                        'Записываем первый регистр
                        Dim sum As String = Replace(recs(i).Amount, "-", "")
                        erText = "INSERT INTO TblRegister (Dte, TransactionType, FldSum, AccountID, TransferID, RecurringID) VALUES (CONVERT(DATETIME, '" & dates(X).ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "'), " & recs(i).RecTransactionTypeID & ", CONVERT(MONEY, '-" & sum & "'), " & recs(i).DebetID & ", 0, " & recs(i).RecID & ")"
                        cmd.CommandText = erText
                        cmd.ExecuteNonQuery()

                        ' This runs on the same connection and transaction, right after the first
                        ' leg is inserted. The largest RegID becomes the link ID for the pair.
                        erText = "SELECT MAX(RegID) AS TransferringID FROM TblRegister"
                        cmd.CommandText = erText
                        reader = cmd.ExecuteReader()
                        While reader.Read
                            transfID = reader("TransferringID")
                        End While
                        reader.Close()
                        ' The first leg's TransferID is set to its own RegID, and the second leg
                        ' gets the same value. Both rows of a transfer therefore share one
                        ' TransferID.
                        erText = "UPDATE TblRegister SET TransferID = " & transfID & " WHERE RegID = " & transfID
                        cmd.CommandText = erText
                        cmd.ExecuteNonQuery()
                        'end of Transfer processing secondstep
                        erText = "INSERT INTO TblRegister (Dte, TransactionType, FldSum, AccountID, TransferID, RecurringID) VALUES (CONVERT(DATETIME, '" & dates(X).ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "'), " & recs(i).RecTransactionTypeID & ", CONVERT(MONEY, '" & sum & "'), " & recs(i).CreditID & ", " & transfID & ", " & recs(i).RecID & ")"
                        cmd.CommandText = erText
                        cmd.ExecuteNonQuery()
                    End If
                    ' Committing all rows of a transfer together means a failure never leaves just
                    ' one leg posted.
                    trans.Commit()                            'Подтверждаем транзакцию
                    Added = True
                Catch ex As SqlCeException
                    trans.Rollback()
                    MessageBox.Show(ex.Message)
                    ' A For loop's upper bound is fixed when the loop starts, so later steps are
                    ' still attempted. The lowered Times only changes the ExecutedUpTo written
                    ' below, and only the first failure lowers it.
                    If X <= Times Then Times = Math.Max(X - 1, 0)
                Finally
                    trans.Dispose()
                    cmd.Dispose()
                    Connection.CnSQL.Close()
                End Try
                Connection.CnSQL.Close()
            Next

            'Update the table and fill with last record's date
            Try
                Connection.CnSQL.Open()
                ' ExecutedUpTo moves to the last generated step, which is on or before toDate, or
                ' to the step before the first one whose posting failed. When Times is 0 it
                ' stays unchanged.
                erText = "UPDATE TblRecurrings SET ExecutedUpTo = CONVERT(DATETIME,'" & dates(Times).ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "') WHERE RecID = " & recs(i).RecID
                cmd = New SqlCeCommand(erText, Connection.CnSQL)
                cmd.ExecuteNonQuery()
                cmd.Dispose()

            Catch ex As SqlCeException
                MessageBox.Show(ex.Message)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                Connection.CnSQL.Close()
            End Try

            'Check if template ends
            updat = False
            Try
                Connection.CnSQL.Open()
                ' The template is read again after the update, so the end check sees the
                ' ExecutedUpTo just written.
                erText = "SELECT * FROM TblRecurrings WHERE RecID = " & recs(i).RecID
                cmd = New SqlCeCommand(erText, Connection.CnSQL)
                reader = cmd.ExecuteReader()
                While reader.Read        ' Here must be only 1 record
                    Select Case Units
                        Case "Days"
                            ' Example: ExecutedUpTo 14 Jan, every 2 days, Ends 15 Jan. The next
                            ' step would be 16 Jan, which is after the end, so the user is told
                            ' the template has run out. The template row itself is not changed.
                            If CDate(reader("ExecutedUpTo")).AddDays(NumberOf) > CDate(reader("Ends")) Then
                                updat = True
                            End If
                        Case "Weeks"
                            If CDate(reader("ExecutedUpTo")).AddDays(NumberOf * 7) > CDate(reader("Ends")) Then
                                updat = True
                            End If
                        Case "Months"
                            If CDate(reader("ExecutedUpTo")).AddMonths(NumberOf) > CDate(reader("Ends")) Then
                                updat = True
                            End If
                        Case "Years"
                            If CDate(reader("ExecutedUpTo")).AddYears(NumberOf) > CDate(reader("Ends")) Then
                                updat = True
                            End If
                    End Select
                End While
                reader.Close()
                cmd.Dispose()
            Catch ex As SqlCeException
                MessageBox.Show(ex.Message)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            Finally
                Connection.CnSQL.Close()
            End Try

            'if ends then tell the user
            If updat Then
                Dim outstr As String
                Try
                    Connection.CnSQL.Open()
                    ' The transaction type's description names the finished template in the
                    ' message to the user.
                    erText = "SELECT TransDescr FROM TblTransactionTypes WHERE TransID=" & recs(i).RecTransactionTypeID
                    cmd = New SqlCeCommand(erText, Connection.CnSQL)
                    reader = cmd.ExecuteReader()
                    While reader.Read
                        outstr = reader("TransDescr")
                    End While
                    reader.Close()
                    cmd.Dispose()

                    ' The message is built from two localized texts placed around the quoted
                    ' description.
                    MessageBox.Show(Connection.GetControlText("FrmMain", "MsgRecurOutlet1", Connection.CurrentLang) & " '" & outstr & "' " & Connection.GetControlText("FrmMain", "MsgRecurOutlet2", Connection.CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1)

                Catch ex As SqlCeException
                    MessageBox.Show(ex.Message)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                Finally
                    Connection.CnSQL.Close()
                End Try
            End If
        Next                            ' next Recurring transaction

        Cursor.Current = Cursors.Default
        ' A single summary message covers all templates, and it is shown only when at least one
        ' date was committed.
        If (Added) Then
            MessageBox.Show(Connection.GetControlText("FrmMain", "MsgRecurAdded", Connection.CurrentLang), "Money Expert", MessageBoxButtons.OK, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button1)
        Else
            Added = False
        End If

    End Sub

    ' разбиение полей типа Periodicity таблицы TblRegister на составляющие (periodicity.units и periodicity.numberof)
    Private Function SqlPeriodicitySplit(ByVal Value As String) As Periodicity
        Dim i1 As String
        Dim i2 As String
        Dim result As New Periodicity
        Try
            ' The first character of the code picks the unit: 1 days, 2 weeks, 3 months, 4 years.
            ' For example, "32" decodes to Months with a step of 2.
            i1 = Microsoft.VisualBasic.Left(Value, 1)
            i2 = Microsoft.VisualBasic.Right(Value, 1)
            Select Case i1
                Case 1
                    result.Units = "Days"
                Case 2
                    result.Units = "Weeks"
                Case 3
                    result.Units = "Months"
                Case 4
                    result.Units = "Years"
            End Select
            ' Only the last character is read, so the step is a single digit. For a one-character
            ' code, that same character is both the unit and the step.
            result.NumberOf = CType(i2, Integer)

        Catch ex As Exception
            ' A non-digit last character makes CType throw. The result then comes back with
            ' NumberOf 0 and an empty Units.
            result.NumberOf = 0
            result.Units = ""
            MessageBox.Show(ex.Message)
        End Try

        Return result
    End Function

    ''' <summary>
    ''' The template is found through the register row selected in JFGrid. It is edited in
    ''' FrmRecurringAdd opened in edit mode, written back, and then posting is run again so that the
    ''' new settings take effect at once.
    ''' </summary>
    Private Sub Edit_Recurring_Template(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim amnt As Decimal
        Dim startD As Date
        Dim endD As Date
        Dim lastD As Date
        Dim periodicityID As Integer
        Dim i As Integer
        Dim RecID As Integer

        ' The recurring list is filled first, so that the Recurrings_Clear and Fill_Recurrings
        ' pair below always has data to replace.
        If RecurringsFilled = False Then
            Fill_Recurrings()
        End If

        Try

            Connection.CnSQL.Open()

            'Создаём строку для получения списка полей
            Dim ErText As String
            ' JFGrid.LineDataIndex is used as a RegID. The join keeps only register rows created
            ' from a template, so a plain entry returns no rows and the local variables keep their
            ' defaults.
            ErText = "SELECT RecID, Starts, Ends, Periodicity, ExecutedUpTo, Amount FROM TblRegister INNER JOIN TblRecurrings ON RecurringID = RecID WHERE RegID=" & JFGrid.LineDataIndex
            Dim cmd As New SqlCeCommand(ErText, Connection.CnSQL)
            Dim reader As SqlCeDataReader
            reader = cmd.ExecuteReader()
            While reader.Read
                RecID = reader("RecID")
                startD = reader("Starts")
                endD = reader("Ends")
                lastD = reader("ExecutedUpTo")
                periodicityID = reader("Periodicity")
                amnt = reader("Amount")
            End While
            reader.Close()
            cmd.Dispose()


            'при создании экземпляра формы присваиваем ему значение Edit=true
            Dim recForm As New FrmRecurringAdd(True)

            ' The form starts at the last executed date when that date is not in the future.
            ' Otherwise it starts at today.
            If lastD <= Today Then
                recForm.pickStAR.Value = lastD
            Else
                recForm.pickStAR.Value = Now.Date
            End If

            recForm.pickEnAR.Value = endD

            For i = 0 To recForm.CmbPeriods.Items.Count - 1
                ' The combo entry whose ID equals the stored Periodicity code is selected. If none
                ' matches, the current selection stays.
                If (CType(recForm.CmbPeriods.Items(i), EvtaVan.EVRAFEN.Utilities.ListItem)).ID = periodicityID Then
                    recForm.CmbPeriods.SelectedIndex = i
                    Exit For
                End If
            Next

            ' NegPos is checked for a positive amount and cleared when BoolValue marks a negative
            ' one. The same rule is reversed at the tmpmoney step.
            If NumberToNumbTxtBox(amnt).BoolValue = True Then
                recForm.NegPos.Checked = False
            Else
                recForm.NegPos.Checked = True
            End If
            recForm.SumTxt.Text = NumberToNumbTxtBox(amnt).Value

            recForm.ShowDialog()
            Dim DTFinfo As System.Globalization.DateTimeFormatInfo = New System.Globalization.CultureInfo("en-US", False).DateTimeFormat

            ' The values are read back from the controls once the dialog closes, before the form
            ' is disposed.
            lastD = recForm.pickStAR.Value
            endD = recForm.pickEnAR.Value
            periodicityID = CType(recForm.CmbPeriods.SelectedItem, EvtaVan.EVRAFEN.Utilities.ListItem).ID
            Dim tmpmoney As String
            ' A cleared NegPos puts a minus sign in front of the typed sum, which matches how
            ' Execute_Recurring stores signed amounts.
            If recForm.NegPos.Checked Then
                tmpmoney = recForm.SumTxt.Text
            Else
                tmpmoney = "-" & recForm.SumTxt.Text
            End If
            recForm.Dispose()
            Dim Units As String
            Dim NumberOf As Integer
            Units = SqlPeriodicitySplit(periodicityID.ToString).Units
            NumberOf = SqlPeriodicitySplit(periodicityID.ToString).NumberOf

            'Update the recurring template
            startD = lastD
            ' Starts and ExecutedUpTo both take the picked start date. The next posting run
            ' therefore counts periods from that date, with the start date itself as step 0.
            ErText = "UPDATE TblRecurrings SET Starts = CONVERT(DATETIME, '" & startD.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "'), Ends = CONVERT(DATETIME, '" & endD.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "'), ExecutedUpTo = CONVERT(DATETIME, '" & lastD.ToString("MM/dd/yy", Globalization.CultureInfo.InvariantCulture) & "'), Periodicity = " & periodicityID & ", Amount = CONVERT(MONEY, '" & tmpmoney & "') WHERE RecID = " & RecID
            cmd = New SqlCeCommand(ErText, Connection.CnSQL)
            cmd.ExecuteNonQuery()
        Catch ex As SqlCeException
            MessageBox.Show(ex.Message)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            Connection.CnSQL.Close()
        End Try

        Cursor.Current = Cursors.WaitCursor

        ' The recurring list is rebuilt from the database so that it shows the edited template.
        Recurrings_Clear()
        Fill_Recurrings()

        ' Running the posting straight away creates any entries the new dates make due.
        Execute_Recurring()
        ' The register and the journal are reloaded only when Execute_Recurring committed at least
        ' one entry.
        If (Added) Then
            Register_Clear()
            Fill_Register()
            Journal_Fact_Load(AccountSelected, SortJFstr)
        End If

        Cursor.Current = Cursors.Default
    End Sub
End Class
