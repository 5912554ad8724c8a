''' <summary>
''' Drives Form2 through its buttons as a user would. Each test writes a Shift-JIS cash-book CSV
''' into its own temp folder, picks it through the open-file dialog with Button1 and loads it with
''' Button2, then reads the DataTable bound to DataGridView1. Every modal window is answered in turn
''' by a handler queued through Modal, and the text of each message box is gathered in _said for the
''' asserts. The master and ledger files live under DORDEREX on the shared test Desktop, which the
''' constructor clears so that no test sees another test's files.
''' </summary>
Public Class Form2Tests
    Implements IDisposable

    ''' <summary>
    ''' Has the 19 columns that Row fills, in the same order; the blank names are fields that Row
    ''' leaves empty.
    ''' </summary>
    Private Const Header As String = "年度,伝番,収支,区分,項,,年月日,,,,,,摘要,会計名コード,目,節,,収入額,支出額"
    Private ReadOnly _folder As String = NewFolder()
    Private ReadOnly _form As New IxnoTec.Form2()
    Private ReadOnly _said As New List(Of String)

    Public Sub New()
        ' PerformClick only fires on a button that can be selected, so the form is shown and its
        ' messages are pumped before any click.
        _form.Show()
        Application.DoEvents()
        ' Deleting the folder removes any master or ledger left by an earlier test, so each test
        ' starts without a master.
        If Directory.Exists(Path.Combine(Desktop, "DORDEREX")) Then Directory.Delete(Path.Combine(Desktop, "DORDEREX"), True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Button5ClosesTheWindow disposes the form itself, so the form is disposed only if it is
        ' still open.
        If Not _form.IsDisposed Then _form.Dispose()
    End Sub

    ''' <summary>One line of the cash-book export: 19 fields, the used ones in their places.</summary>
    Private Shared Function Row(nendo As String, denban As String, shushi As String, kou As String, day As String, tekiyo As String,
                                code As String, moku As String, setsu As String, income As String, expense As String) As String
        ' The used values land in fields 1–3, 5, 7, 13–16, 18 and 19, matching Header; 区分 stays
        ' blank.
        Return String.Join(",", {nendo, denban, shushi, "", kou, "", day, "", "", "", "", "", tekiyo, code, moku, setsu, "", income, expense})
    End Function

    Private Function CashBook(name As String, ParamArray lines As String()) As String
        Dim fileName As String = Path.Combine(_folder, name)
        File.WriteAllLines(fileName, {Header}.Concat(lines), ShiftJis)
        Return fileName
    End Function

    Private Sub Choose(fileName As String)
        ' Button1 opens the file dialog, and Pick types the path into it; Modal fails if no dialog
        ' took that handler.
        Modal(Sub() Click(_form, "Button1"), Pick(fileName))
    End Sub

    Private Sub Load(fileName As String, ParamArray answers As DialogResult())
        Choose(fileName)
        ' Each answer handles one message box, in order. Passing none means the load must raise no
        ' box, because the handler queue would be empty and the box would go unanswered.
        Modal(Sub() Click(_form, "Button2"), answers.Select(Function(a) Answer(_said, a)).ToArray())
    End Sub

    Private Function Grid() As DataTable
        ' Gives Nothing until a load has bound a table, which
        ' Button2NeedsAFileAndAsksWhenTheNameLacksSuito relies on.
        Return CType(Find(Of DataGridView)(_form, "DataGridView1").DataSource, DataTable)
    End Function

    Private Function Cells(column As String) As String()
        Return Grid().AsEnumerable().Select(Function(r) r(column).ToString()).ToArray()
    End Function

    Private Sub Master(ParamArray lines As String())
        Directory.CreateDirectory(Path.Combine(Desktop, "DORDEREX"))
        File.WriteAllLines(Path.Combine(Desktop, "DORDEREX", "会計マスタ.csv"), {"会計名コード,会計名,項,目,節,収支"}.Concat(lines), ShiftJis)
    End Sub

    <Fact>
    Public Sub TheStartOpensForm2()
        Dim flags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' MyApplication's constructor is not public. Invoking OnCreateMainForm sets MainForm
        ' without starting the application loop.
        Dim app As Object = Activator.CreateInstance(GetType(IxnoTec.Form2).Assembly.GetType("IxnoTec.My.MyApplication"), True)
        app.GetType().GetMethod("OnCreateMainForm", flags).Invoke(app, Nothing)
        Dim main As Form = CType(app.GetType().GetProperty("MainForm", flags).GetValue(app), Form)
        Assert.IsType(Of IxnoTec.Form2)(main)
        Assert.Equal("会計マスタ", main.Text)
        main.Dispose()
    End Sub

    <Fact>
    Public Sub Button1ShowsTheChosenFile()
        Dim fileName As String = CashBook("2019_shusi_suito.csv")
        Choose(fileName)
        Assert.Equal(fileName, Find(Of Label)(_form, "LblPath").Text)
    End Sub

    <Fact>
    Public Sub Button2KeepsNumberedIncomeAndExpenseRows()
        ' The 合計 line and the 振替 row are dropped. The Heisei date 平成31年04月01日 becomes 2019/04/01,
        ' and 年度 31 gives 西暦年度 2019 while 45 gives 2063.
        Load(CashBook("2019_shusi_suito.csv",
                      "合計,,,,,,,,,,,,,,,,,,",
                      Row("31", "1", "収入", "授業料", "2019年04月30日", "授業料", "1101", "授業料", "", "5000", "0"),
                      Row("31", "2", "振替", "授業料", "2019年04月30日", "振替", "1101", "授業料", "", "0", "0"),
                      Row("45", "3", "支出", "教育費", "平成31年04月01日", "文具", "2101", "消耗品", "", "0", "1200")))
        Assert.Empty(_said)
        Assert.Equal({"1", "3"}, Cells("伝番"))
        Assert.Equal({"2019/04/30", "2019/04/01"}, Cells("年月日"))
        Assert.Equal({"2019", "2063"}, Cells("西暦年度"))
        Assert.Equal({"5000", "0"}, Cells("収入額"))
        Assert.Equal({"1101", "2101"}, Cells("会計名コード"))
    End Sub

    <Fact>
    Public Sub Button2NeedsAFileAndAsksWhenTheNameLacksSuito()
        ' With no file chosen, Button2 shows no box and binds nothing.
        Click(_form, "Button2")
        Assert.Null(Grid())
        Dim fileName As String = CashBook("2019_shusi.csv", Row("31", "1", "収入", "授業料", "2019年04月30日", "授業料", "1101", "授業料", "", "5000", "0"))
        ' Answering No to the name question leaves the grid unbound; the Yes run asks the same
        ' question once more and then loads the single row.
        Load(fileName, DialogResult.No)
        Assert.Null(Grid())
        Load(fileName, DialogResult.Yes)
        Assert.Equal({"ファイル名に shusi が含まれてません。実行しますか？", "ファイル名に shusi が含まれてません。実行しますか？"}, _said)
        Assert.Equal(1, Grid().Rows.Count)
    End Sub

    <Fact>
    Public Sub Button3AppliesTheSingleMatchingMasterRow()
        Master("110101,授業料,授業料,授業料,,収入",
               "210101,返金,授業料,返金,,支出",
               "210201,文具,教育費,消耗品,,支出",
               "210202,用紙,教育費,消耗品,,支出")
        ' Row 1 matches only 110101 and takes its code. Row 2 matches only 210101, a 支出 row, so
        ' its 500 income turns into -500 expense. Row 3 matches two master rows and row 4 matches
        ' none, so both keep their codes.
        Load(CashBook("2019_shusi_suito.csv",
                      Row("31", "1", "収入", "授業料", "2019年04月30日", "授業料", "1101", "授業料", "", "5000", "0"),
                      Row("31", "2", "収入", "授業料", "2019年05月01日", "返金", "1102", "返金", "", "500", "0"),
                      Row("1", "3", "支出", "教育費", "2019年05月02日", "文具", "2102", "消耗品", "", "0", "1200"),
                      Row("1", "4", "支出", "施設費", "2019年05月02日", "修繕", "2103", "修繕", "", "0", "800"),
                      Row("31", "5", "支出", "施設費", "", "修繕", "2103", "修繕", "", "0", "700")))
        Click(_form, "Button3")
        Assert.Equal({"110101", "210101", "2102", "2103", "2103"}, Cells("会計名コード"))
        Assert.Equal({"収入", "支出", "支出", "支出", "支出"}, Cells("収支"))
        Assert.Equal({"5000", "0", "0", "0", "0"}, Cells("収入額"))
        Assert.Equal({"0", "-500", "1200", "800", "700"}, Cells("支出額"))
        ' Only the row dated 2019年05月01日 changes its 年度, from 31 to 1. The April row and the
        ' undated row 5 keep 31.
        Assert.Equal({"31", "1", "1", "1", "31"}, Cells("年度"))
    End Sub

    <Fact>
    Public Sub Button3WithoutTheMasterSaysSo()
        Load(CashBook("2019_shusi_suito.csv", Row("31", "1", "収入", "授業料", "2019年05月01日", "授業料", "1101", "授業料", "", "5000", "0")))
        ' Without the master, Button3 shows one message and leaves 年度 untouched.
        Modal(Sub() Click(_form, "Button3"), Answer(_said, DialogResult.OK))
        Assert.Equal({"会計マスタ　変換を先に実行してください。"}, _said)
        Assert.Equal({"31"}, Cells("年度"))
    End Sub

    <Fact>
    Public Sub Button4WritesTheLedgerCsv()
        Load(CashBook("2019_shusi_suito.csv",
                      Row("31", "1", "収入", "授業料", "2019年04月30日", "授業料", "1101", "授業料", "", "5000", "0"),
                      Row("31", "2", "支出", "教育費", "2019年04月30日", "文具", "2101", "消耗品", "前期", "0", "1200")))
        Modal(Sub() Click(_form, "Button4"), Answer(_said, DialogResult.OK))
        Assert.Equal({"書き出し件数 :2件"}, _said)
        ' The ledger reorders the columns, leaves 支払先 and 予算額 blank and keeps 節. Its header line
        ' is not counted in the 2件 message.
        Assert.Equal({"年度,年月日,会計名コード,摘要,支払先,予算額,収入額,支出額,収支,項,目,節,伝番,西暦年度",
                      "31,2019/04/30,1101,授業料,,,5000,0,収入,授業料,授業料,,1,2019",
                      "31,2019/04/30,2101,文具,,,0,1200,支出,教育費,消耗品,前期,2,2019"},
                     File.ReadAllLines(Path.Combine(Desktop, "DORDEREX", "会計管理.csv"), ShiftJis))
    End Sub

    <Fact>
    Public Sub Button5ClosesTheWindow()
        Click(_form, "Button5")
        Assert.True(_form.IsDisposed)
    End Sub
End Class
