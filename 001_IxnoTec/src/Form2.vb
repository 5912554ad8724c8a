' Loads a Shift-JIS CSV of accounting entries into a DataTable, reconciles it against an account
' master CSV, and writes the result to a new CSV in a DORDEREX folder on the desktop. Button1 only
' stores the chosen path in StrReadFile. Button2 parses that file into Dt1 and binds the grid.
' Button3 corrects Dt1 rows in place from 会計マスタ.csv. Button4 exports through DvCsv, a view over
' Dt1. Button2 must run before Button3 and Button4 have rows to work on, and because the grid and
' the export read the same table, Button3's changes appear in both.
Imports System.IO
Imports System.Text

Public Class Form2
    ''' <summary>
    ''' Set only by Button1. While it is still Nothing, File.Exists returns False, so Button2 exits
    ''' without doing anything.
    ''' </summary>
    Dim StrReadFile As String
    Dim Dt1 As New DataTable
    Dim DvCsv As New DataView

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        'open ファイルを開くダイアログクラス
        Dim dialog As New OpenFileDialog()

        'デフォルトのファイル名
        dialog.FileName = "a.csv"
        'デフォルトの表示ディレクトリ
        dialog.InitialDirectory = "C:\"
        '表示するファイルのフィルタ
        dialog.Filter = "CSVファイル(*.csv)|*.csv"
        'ダイアログのタイトル
        dialog.Title = "開くファイルを選択してください"
        '最後に選択したフォルダを記憶する(True)か,しない(False)
        dialog.RestoreDirectory = True
        '存在しないファイルの名前が指定されたとき警告を表示するか
        dialog.CheckFileExists = True
        '存在しないパスが指定されたとき警告を表示するか
        dialog.CheckPathExists = True

        'open ダイアログを表示
        If dialog.ShowDialog() = DialogResult.OK Then

            '選択されたファイル名とパスを出力
            LblPath.Text = dialog.FileName
            StrReadFile = dialog.FileName
        End If
    End Sub

    Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' A missing file ends the load silently. A path without "suito" only asks for
        ' confirmation, and answering No aborts.
        If System.IO.File.Exists(StrReadFile) Then

            If StrReadFile.IndexOf("suito") < 0 Then
                If MessageBox.Show("ファイル名に shusi が含まれてません。実行しますか？", "確認", MessageBoxButtons.YesNo) = DialogResult.No Then Exit Sub
            End If

        Else
            Exit Sub
        End If

        ' A fresh table on every load, so a second load replaces the earlier rows instead of
        ' appending to them.
        Dt1 = New DataTable
        Dt1.Columns.Add("年度", GetType(System.String))
        Dt1.Columns.Add("年月日", GetType(System.String))
        Dt1.Columns.Add("会計名コード", GetType(System.String))
        Dt1.Columns.Add("摘要", GetType(System.String))
        Dt1.Columns.Add("支払先", GetType(System.String))
        Dt1.Columns.Add("収入額", GetType(System.String))
        Dt1.Columns.Add("支出額", GetType(System.String))
        Dt1.Columns.Add("収支", GetType(System.String))
        Dt1.Columns.Add("項", GetType(System.String))
        Dt1.Columns.Add("目", GetType(System.String))
        Dt1.Columns.Add("節", GetType(System.String))
        Dt1.Columns.Add("伝番", GetType(System.String))
        Dt1.Columns.Add("西暦年度", GetType(System.Int64))

        '会計マスターのを読混
        Using reader As New StreamReader(StrReadFile, System.Text.Encoding.GetEncoding("shift_jis"))

            Dim st2 As String() = {}

            Dim row As DataRow


            ' Reads every line to the end of the file. Each line is split on plain commas, and the
            ' lookups below reach index 18, so a data line needs at least 19 fields.
            Do While reader.Peek() > -1

                st2 = reader.ReadLine().Split(","c)

                ' Lines whose first field is not numeric, such as a header, are skipped.
                If IsNumeric(st2(0)) Then
                    row = Dt1.NewRow()

                    row.Item("年度") = st2(0)

                    ' Only a date field longer than 10 characters is parsed, using its first 11
                    ' characters. Otherwise 年月日 stays DBNull, whose ToString is empty, and Button3
                    ' checks for that before parsing.
                    If st2(6).Length > 10 Then
                        row.Item("年月日") = CDate(st2(6).Substring(0, 11)).ToString("yyyy/MM/dd")
                        row.Item("年月日") = row.Item("年月日").ToString.Replace("年", "/")
                        row.Item("年月日") = row.Item("年月日").ToString.Replace("月", "/")
                        row.Item("年月日") = row.Item("年月日").ToString.Replace("日", "")
                        ' StrConv with Narrow turns any full-width characters left in the date
                        ' into half-width ones.
                        row.Item("年月日") = StrConv(row.Item("年月日").ToString, VbStrConv.Narrow)
                    End If
                    row.Item("会計名コード") = st2(13)
                    row.Item("摘要") = st2(12)
                    row.Item("支払先") = ""
                    row.Item("収入額") = st2(17)
                    row.Item("支出額") = st2(18)
                    row.Item("収支") = st2(2)
                    row.Item("項") = st2(4)
                    row.Item("目") = st2(14)
                    row.Item("節") = st2(15)
                    row.Item("伝番") = st2(1)

                    If IsNumeric(row.Item("年度").ToString) Then
                        ' Arithmetic on the numeric 年度. For example, 25 is below 40, so it gives
                        ' 25 + 1988 = 2013, while 45 gives 45 + 2018 = 2063.
                        If CInt(row.Item("年度").ToString) < 40 Then
                            row.Item("西暦年度") = CInt(row.Item("年度").ToString) + 1988
                        Else
                            row.Item("西暦年度") = CInt(row.Item("年度").ToString) + 2018

                        End If
                    Else
                        row.Item("西暦年度") = 2019

                    End If

                    ' Only rows whose 収支 trims to 収入 or 支出 are kept. Button3 relies on this when
                    ' it builds the column name 収入額 or 支出額.
                    If st2(2).Trim = "収入" OrElse st2(2).Trim = "支出" Then
                        Dt1.Rows.Add(row)
                    End If
                End If

            Loop

        End Using

        ' The export reads this view and the grid is bound to the table itself, so both show the
        ' same rows.
        DvCsv = New DataView(Dt1)
        DataGridView1.DataSource = Dt1



    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        Dim fileName As String
        ' The master must already exist in the DORDEREX folder on the desktop.
        fileName = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\DORDEREX\会計マスタ.csv"

        ' The master has to be produced beforehand, and the message tells the user to run that
        ' conversion first.
        If System.IO.File.Exists(fileName) = False Then
            MessageBox.Show("会計マスタ　変換を先に実行してください。")
            Exit Sub
        End If
        '見つかった項・目・節に合わせて、収入・支出の収支てつけなおし。

        Dim DT As New DataTable
        DT.Clear()
        DT.Columns.Add("会計名コード")
        DT.Columns.Add("項")
        DT.Columns.Add("目")
        DT.Columns.Add("節")
        DT.Columns.Add("収支")

        '会計マスターのを読込
        Using reader As New StreamReader(fileName, System.Text.Encoding.GetEncoding("shift_jis"))

            Dim st As String() = {}
            Dim row As DataRow

            Do While reader.Peek() > -1

                st = reader.ReadLine().Split(","c)

                ' Master lines are kept only if their first field is numeric. Fields 0 and 2–5
                ' become code, 項, 目, 節 and 収支.
                If IsNumeric(st(0)) Then
                    row = DT.NewRow()

                    row.Item("会計名コード") = st(0)
                    row.Item("項") = st(2)
                    row.Item("目") = st(3)
                    row.Item("節") = st(4)
                    row.Item("収支") = st(5)
                    DT.Rows.Add(row)
                End If

            Loop

        End Using
        Dim dv As New DataView(DT)

        For I As Integer = 0 To Dt1.Rows.Count - 1


            ' Single quotes are doubled so that values containing them stay valid string literals
            ' in the RowFilter expression.
            dv.RowFilter = "項='" & Dt1.Rows(I)("項").ToString.Replace("'", "''") & "' and 目='" & Dt1.Rows(I)("目").ToString.Replace("'", "''") & "' and 節='" & Dt1.Rows(I)("節").ToString.Replace("'", "''") & "'"

            ' Only an exact single match in the master is applied. Rows with zero or several
            ' matches keep their values and their code.
            If dv.Count = 1 Then

                If Dt1.Rows(I)("収支").ToString.Trim <> dv.Item(0)("収支").ToString.Trim Then

                    ' The amount column name is built from the current 収支. For example, a 支出 row
                    ' with 支出額 "500" whose master says 収入 gets 収入額 "-500" and 支出額 "0", and its 収支
                    ' becomes 収入.
                    Dim KINGAKU As Decimal = CDec(Dt1.Rows(I)(Dt1.Rows(I)("収支").ToString.Trim & "額"))

                    If dv.Item(0)("収支").ToString.Trim = "収入" Then
                        Dt1.Rows(I)("収入額") = (KINGAKU * -1).ToString
                        Dt1.Rows(I)("支出額") = "0"
                    End If
                    If dv.Item(0)("収支").ToString.Trim = "支出" Then
                        Dt1.Rows(I)("支出額") = (KINGAKU * -1).ToString
                        Dt1.Rows(I)("収入額") = "0"
                    End If
                    ' Once 収支 matches the master, a second run of Button3 no longer flips the
                    ' sign.
                    Dt1.Rows(I)("収支") = dv.Item(0)("収支").ToString.Trim

                End If
                ' The code is taken from the master whenever there is a single match, even if 収支
                ' already agreed.
                Dt1.Rows(I)("会計名コード") = dv.Item(0)("会計名コード").ToString
            End If


            ' From 2019/05/01 on, a 年度 above 30 has 30 subtracted, so 31 becomes 1; earlier dates
            ' and rows without a date keep their year.
            If Dt1.Rows(I)("年月日").ToString <> "" AndAlso CDate(Dt1.Rows(I)("年月日").ToString) >= CDate("2019/05/01") Then
                ' The subtraction applies only when 年度 is above 30, so a second run leaves an
                ' already reduced value such as 1 unchanged.
                If CInt(Dt1.Rows(I)("年度").ToString) > 30 Then
                    Dt1.Rows(I)("年度") = CInt(Dt1.Rows(I)("年度").ToString()) - 30
                End If
            End If

        Next

    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click


        Dim StrWrite As String

        Dim i As Long = 0
        Dim folderPath As String = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\DORDEREX"

        If Not Directory.Exists(folderPath) Then
            Directory.CreateDirectory(folderPath)
        End If

        ' False overwrites any existing 会計管理.csv rather than appending to it.
        Using sw As StreamWriter = New StreamWriter(folderPath & "\会計管理.csv", False, System.Text.Encoding.GetEncoding("shift_jis"))
            'データの書込
            sw.WriteLine("年度,年月日,会計名コード,摘要,支払先,予算額,収入額,支出額,収支,項,目,節,伝番,西暦年度")

            For idx As Integer = 0 To DvCsv.Count - 1

                StrWrite = DvCsv(idx)("年度").ToString() & ","
                StrWrite &= DvCsv(idx)("年月日").ToString() & ","
                StrWrite &= DvCsv(idx)("会計名コード").ToString() & ","
                StrWrite &= DvCsv(idx)("摘要").ToString() & ","
                StrWrite &= DvCsv(idx)("支払先").ToString() & ","
                StrWrite &= ","
                StrWrite &= DvCsv(idx)("収入額").ToString() & ","
                StrWrite &= DvCsv(idx)("支出額").ToString() & ","
                StrWrite &= DvCsv(idx)("収支").ToString() & ","
                StrWrite &= DvCsv(idx)("項").ToString() & ","
                StrWrite &= DvCsv(idx)("目").ToString() & ","
                StrWrite &= DvCsv(idx)("節").ToString() & ","
                StrWrite &= DvCsv(idx)("伝番").ToString() & ","
                StrWrite &= DvCsv(idx)("西暦年度").ToString()
                sw.WriteLine(StrWrite)

                ' Counts the written lines, so the final message equals DvCsv.Count.
                i += 1
            Next
        End Using

        MessageBox.Show("書き出し件数 :" & i.ToString & "件", "終了です")

    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        ' Disposing the form closes it.
        Me.Dispose()
    End Sub
End Class
