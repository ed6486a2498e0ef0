' Previews and prints a list of employees grouped by department, with a subtotal of 給与 for each
' department, read from an .mdb file in the startup folder. The preview dialog shows pd, and its
' first toolbar button is replaced by one that opens a printer dialog before printing. For each
' run, pd_BeginPrint resets all paging state, connects and opens a reader sorted by 所属, and
' cancels the run on error or when there are no rows. pd_PrintPage then draws one page per call,
' printing headers, detail lines and subtotals. Form fields (LineNo, PageNo, Rec, the flags and
' the current reader row) carry position and totals from one page to the next. pd_EndPrint closes
' the connection.
Imports System.Drawing.Printing
Imports lightbox.db

Public Class Form1

    ''' <summary>
    ''' Passes the 印刷 button rather than the menu item as sender, because 印刷_Click casts its sender
    ''' to Button.
    ''' </summary>
    Private Sub 印刷開始_MenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles 印刷開始_MenuItem.Click
        印刷_Click(印刷, e)
    End Sub

    Private Sub 印刷_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles 印刷.Click
        ' Any sender that is not a Button makes this cast throw.
        Console.WriteLine(CType(sender, Button).Name)
        Console.WriteLine(e.ToString)

        印刷プレビューダイアログ.ShowDialog()
    End Sub


    '   起動時の処理   Loadイベントハンドラ　デザイナのメニューから生成
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        印刷_MouseLeave(Nothing, Nothing)

        ' Attached once at load because pd is reused by every preview and print run; attaching
        ' again would run each handler twice per event.
        AddHandler pd.PrintPage, AddressOf pd_PrintPage
        AddHandler pd.BeginPrint, AddressOf pd_BeginPrint
        AddHandler pd.EndPrint, AddressOf pd_EndPrint

    End Sub
    Private Sub 印刷_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles 印刷.MouseEnter
        ステータス.Text = "クリックして下さい"
    End Sub

    Private Sub 印刷_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles 印刷.MouseLeave
        ステータス.Text = "印刷処理サンプルです"
    End Sub


    ''' <summary>
    ''' One PrintDocument is shared by the preview and by real printing, so the paging fields below
    ''' must be reset in BeginPrint for each run.
    ''' </summary>
    Dim pd As New PrintDocument
    Dim prtDialog As New System.Windows.Forms.PrintDialog

    ' フォント
    Dim pf As New Font("ＭＳ 明朝", 12)
    Dim pfTitle As New Font("ＭＳ 明朝", 24, FontStyle.Bold)

    ''' <summary>
    ''' Set on every page by GetContectData; PrString draws through these.
    ''' </summary>
    Dim prContext As Graphics
    Dim TopMargin As Integer
    Dim LeftMargin As Integer

    ' 印刷用定数
    Dim LineNo As Integer = 0                               ' 現在の行数
    ''' <summary>
    ''' A detail row may be printed while LineNo is at most 28, so rows 6 through 28 carry body
    ''' lines and LineNo 29 forces a new page.
    ''' </summary>
    Dim LineMax As Integer = 28                             ' １ページの行数
    Dim PageNo As Integer = 1                               ' 印刷中の頁
    ''' <summary>
    ''' Running total of 給与 for the current department; cleared after each subtotal line is printed.
    ''' </summary>
    Dim Ksum As Integer = 0                                 '　所属内の計   


    ''' <summary>
    ''' Holds the previous row's values, filled by GetValues. Index 3 is compared with 所属 to detect
    ''' a department change, index 13 supplies the name on continuation headers, and an empty index
    ''' 3 means no row has been printed yet.
    ''' </summary>
    Dim Rec() As Object = {"", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", ""}

    ' 制御用変数
    Dim BreakSyozoku As Boolean = False             ' Trueで所属が変わったことを表す
    Dim bRet As Boolean = False                     ' 読込結果
    ''' <summary>
    ''' Set by UserBreakHeader or UserBreakSum when their line does not fit; cleared at the start of
    ''' each page.
    ''' </summary>
    Dim bExit As Boolean = False                            ' ＞＞印刷中状態のFlag << True :  印刷処理を中止する
    ''' <summary>
    ''' Set when a subtotal did not fit, so the next page first repeats the previous department's
    ''' header from Rec.
    ''' </summary>
    Dim bOption As Boolean = False                          ' 印刷中状態の制御
    ''' <summary>
    ''' True after a page break caused by line count, so the next page does not print the same
    ''' subtotal again.
    ''' </summary>
    Dim bMainLineOverSum As Boolean = False
    Dim bMainLineOverHead As Boolean = False

    ''' <summary>
    ''' Created on the first BeginPrint and reused afterwards.
    ''' </summary>
    Dim db As DbInterface = Nothing

    ''' <summary>
    ''' Windows Forms needs a single-threaded apartment for its dialogs.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main()
        System.Windows.Forms.Application.Run(New Form1())
    End Sub

    Public Sub New()
        InitializeComponent()

    End Sub

    Private Sub 印刷プレビューダイアログ_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles 印刷プレビューダイアログ.Load

        印刷プレビューダイアログ.DesktopLocation = New System.Drawing.Point(0, 0)
        印刷プレビューダイアログ.Document = pd
        ' Takes the preview's toolbar and replaces its first button. Printing from the preview then
        ' goes through printer selection first. Under Mono the toolbar is a ToolBar at Controls(0),
        ' elsewhere a ToolStrip at Controls(1).
        If TypeOf 印刷プレビューダイアログ.Controls(0) Is ToolBar Then
            Dim bar As ToolBar = CType(印刷プレビューダイアログ.Controls(0), ToolBar)
            Dim barPrint As New ToolBarButton()
            ' Reuses the original button's icon so the replacement looks unchanged.
            barPrint.ImageIndex = bar.Buttons(0).ImageIndex
            barPrint.ToolTipText = "プリンタ選択"
            bar.Buttons(0) = barPrint
            ' ButtonClick fires for every button on the bar, so the handler acts only when the
            ' replacement button is clicked.
            AddHandler bar.ButtonClick, Sub(s As Object, ev As ToolBarButtonClickEventArgs) If ev.Button Is barPrint Then print_start(s, ev)
        Else
            Dim tb As ToolStrip = CType(印刷プレビューダイアログ.Controls(1), ToolStrip)

            ' The icon is taken before the original item is removed.
            Dim btnImage As System.Drawing.Image = tb.Items.Item(0).Image
            Dim btnPrint As ToolStripButton = New ToolStripButton()
            btnPrint.DisplayStyle = ToolStripItemDisplayStyle.Image
            btnPrint.Image = btnImage
            btnPrint.ImageTransparentColor = System.Drawing.Color.Magenta
            btnPrint.Name = "ToolStripButton1"
            btnPrint.Size = New System.Drawing.Size(23, 22)
            btnPrint.Text = "プリンタ選択"

            ' 新しいボタンに置き換える
            tb.Items.RemoveAt(0)
            tb.Items.Insert(0, btnPrint)

            ' ボタンイベントの設定
            AddHandler btnPrint.Click, AddressOf print_start
        End If

        ' The dialog is bound to pd, so the printer chosen there applies to pd.Print.
        prtDialog.PrinterSettings = New System.Drawing.Printing.PrinterSettings
        prtDialog.Document = pd

    End Sub

    Private Sub print_start(ByVal sender As System.Object, ByVal e As System.EventArgs)
        '印刷ボタンがクリックされたときは、印刷ダイアログを表示する
        ' Mono's preview leaves its own controller on pd, so printing sets a printer's controller
        ' and gives the preview's back afterwards.
        Dim previewController As PrintController = pd.PrintController
        pd.PrintController = New StandardPrintController
        If prtDialog.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            '印刷を開始する
            pd.Print()
        End If
        ' Restored whether or not the dialog was confirmed, so later preview rendering keeps
        ' working.
        pd.PrintController = previewController
    End Sub

    ''' <summary>
    ''' The reader cannot be rewound, so every run (preview or print) reconnects and queries again
    ''' from page 1.
    ''' </summary>
    Private Sub pd_BeginPrint(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        Dim sql As String

        ' 印刷状態の初期化
        PageNo = 1
        LineNo = 0
        Ksum = 0
        bOption = False
        bMainLineOverSum = False
        bMainLineOverHead = False
        BreakSyozoku = False
        For i As Integer = 0 To Rec.Length - 1
            Rec(i) = ""
        Next

        If db Is Nothing Then
            Dim str As String = Application.StartupPath
            str &= "\販売管理C.mdb"
            db = New DbAccess(str)
        End If

        'まず接続する
        If db.Connect = False Then
            ' Cancelling here stops the run before any PrintPage call.
            MessageBox.Show(db.myError)
            e.Cancel = True
            Exit Sub
        End If


        'クエリー(SELECT)を実行する。
        sql = "select 社員マスタ.*,コード名称マスタ.* from 社員マスタ left outer join コード名称マスタ on 社員マスタ.所属 = コード名称マスタ.コード "
        ' Ordering by 所属 is needed because a break is detected only by comparing each row with the
        ' one before it.
        sql &= " where コード名称マスタ.区分 = 2 order by 所属"

        If db.Query(sql) = False Then
            MessageBox.Show(db.myError)
            e.Cancel = True
            Exit Sub
        End If

        If CType(db, DbAccess).myReader.HasRows Then
        Else
            MessageBox.Show("印字データが存在しません")
            e.Cancel = True
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' BeginPrint reconnects on the next run.
    ''' </summary>
    Private Sub pd_EndPrint(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        If db Is Nothing = False Then
            db.Close()
        End If
    End Sub

    ' ジェネレート印刷処理
    Private Sub pd_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        ' Stays False unless some overflow below requests another page.
        e.HasMorePages = False                                  '   印刷終了
        bExit = False

        ' SQL  "select 社員マスタ.*,コード名称マスタ.* from 社員マスタ left outer join コード名称マスタ on 社員マスタ.所属 = コード名称マスタ.コード  where コード名称マスタ.区分 = 2 order by 所属"

        GetContectData(e)                                       ' 印刷領域情報の取得

        'クエリー(SELECT)を実行する　PageBegoing Event で実行
        PrForm(e)                                               '   帳票の書式を印字
        ' Only the first page reads a row; later pages resume with the row that did not fit on the
        ' previous page.
        If PageNo = 1 Then
            bRet = db.Read()
        End If
        If bOption Then
            bOption = False
            UserBreakHeader(1)                          ' 所属別見出し処理  パラメータにより改頁後先頭見出し
        End If


        While bRet                                          ' 読み込みループ
            ' On the first row Rec(3) is "", so a break is flagged, and the department header is
            ' printed while the subtotal is skipped.
            If Rec(3).ToString <> db.GetValue("所属") Then
                BreakSyozoku = True                         ' break発生
            End If
            If bMainLineOverSum = False Then
                If BreakSyozoku And (Rec(3).ToString <> "") Then
                    UserBreakSum()                          ' 所属計 ユーザー処理
                    ' The subtotal did not fit; the current row stays unprinted and bOption makes
                    ' the next page repeat the header first.
                    If bExit Then
                        PageNo += 1
                        e.HasMorePages = True
                        Exit While
                    End If
                End If
            End If
            ' Example: after printing on row 28, LineNo is 29, so this row moves to the next page.
            If LineNo > LineMax Then                            '   ここから　次ページ処理
                PageNo += 1
                e.HasMorePages = True
                bMainLineOverSum = True
                Exit While
            End If

            If bMainLineOverHead = False Then
                ' LineNo = 6 means the top of a page, so every page opens with a department
                ' header.
                If LineNo = 6 Or BreakSyozoku Then
                    UserBreakHeader()                           ' UserBreakSum で改ページした場合は　先頭見だしへ 最上行ﾊﾟﾗﾒｰﾀ = False
                    If bExit Then
                        PageNo += 1                                 ' bExit = False Then    OverFrowがあればその明細 
                        e.HasMorePages = True
                        bMainLineOverSum = True
                        Exit While
                    End If
                End If
            End If

            ' Reaching this point means the row will be printed, so the carry-over flag is
            ' cleared.
            bMainLineOverSum = False                            '  ここへ来たら明細レベルの印刷
            bMainLineOverHead = False
            PrString(LineNo, 0, db.GetValue("社員コード"))          '   ユーザー処理
            PrString(LineNo, 100, db.GetValue("氏名"))
            ' Right-aligns to 9 characters: 250000 becomes "  250,000". Longer text keeps only its
            ' last 9 characters.
            Dim st As String = ("         " & Integer.Parse(db.GetValue("給与")).ToString("#,0"))
            st = st.Substring(st.Length - 9)
            PrString(LineNo, 356, st)

            ' Integer.Parse throws if 給与 is empty or not numeric.
            Ksum += Integer.Parse(db.GetValue("給与"))                     ' LineCounterの加算 及び 集計         SUM ( a ,b )
            LineNo += 1                                     '   最下行に達していれば次ページへ

            ' Copied before the next Read so that Rec holds the previous row on the next pass.
            CType(db, DbAccess).myReader.GetValues(Rec)                              '   PREVIOUS RECORD

            BreakSyozoku = False                                '  状態を戻す 
            bRet = db.Read()                                        '   次レコードの読込
            If bRet = False Then
                Exit While                  '  Loopの終了
            End If

        End While

        ' After the last row the final subtotal is printed. If it does not fit, one more page
        ' repeats the header from Rec and then prints only that subtotal.
        If bRet = False Then                                    '  最後のレコード
            UserBreakSum()                                       '  改行集計 すでに改ページ済の場合は PageEndとなる。
            If bExit Then
                PageNo += 1
                e.HasMorePages = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' With Opt = 0 the name comes from the current reader row. Otherwise it comes from Rec, for a
    ''' continuation page that still belongs to the previous department.
    ''' </summary>
    Private Sub UserBreakHeader(Optional ByVal Opt As Integer = 0)
        ' At LineNo 28 or more, no detail row would fit under the header, so a page break is
        ' requested instead.
        If Not LineNo <= LineMax - 1 Then
            bExit = True                                        '  最下行では明細の１行見出しが出力できないため改ページ
        Else
            PrString(LineNo, 0, "所属")
            If Opt = 0 Then
                PrString(LineNo, 70, db.GetValue("名称"))
            Else
                PrString(LineNo, 70, Rec(13).ToString())
            End If
            LineNo += 1
        End If
    End Sub

    ''' <summary>
    ''' A subtotal fits up to LineNo 28; beyond that it is deferred to the next page through bExit
    ''' and bOption.
    ''' </summary>
    Private Sub UserBreakSum()
        If LineNo > LineMax Then                                   '   行数を超えているか
            bExit = True
            bOption = True
        Else
            PrString(LineNo, 300, "合計")
            ' Padded to the same 9-character width as detail amounts so the columns line up.
            Dim st As String = Ksum.ToString("#,0").PadLeft(9)
            PrString(LineNo, 356, st)

            Ksum = 0                                            '   集計変数のクリア
            LineNo = LineNo + 1                                      '   集計行の印字後　行数を加算
        End If
    End Sub
    ''' <summary>
    ''' Read on every page because the Graphics object and margins belong to that page's event.
    ''' </summary>
    Private Sub GetContectData(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        LeftMargin = e.MarginBounds.Left              ' 印刷有効領域を求める
        TopMargin = e.MarginBounds.Top
        prContext = e.Graphics
    End Sub

    ''' <summary>
    ''' Rows are 1-based: row 1 sits at TopMargin, and each row adds the body font's height plus 6,
    ''' whatever TargetFont is. Example: with height h, row 6 is at TopMargin + 5 × (h + 6), rounded
    ''' to whole pixels.
    ''' </summary>
    Private Sub PrString(ByVal row As Integer, ByVal x As Integer, ByVal str As String, Optional ByVal TargetFont As Font = Nothing)
        If TargetFont Is Nothing Then
            TargetFont = pf
        End If

        Dim y As Integer = 0
        'Y座標の計算を行う
        ' 出力開始YX位置     行間隔はフォントサイズから導く

        y = TopMargin + (row - 1) * (pf.GetHeight(prContext) + 6)

        prContext.DrawString(str, TargetFont, Brushes.Black, LeftMargin + x, y)

    End Sub

    ' プレビュー・印刷帳票に印字する。
    Private Sub PrForm(ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' The bold title uses the body font's row grid, so it shares row 1 with the page number.
        PrString(1, 20, "＊＊ 所属別支給額合計表 ＊＊", pfTitle)
        ' Keeps the last 3 characters: page 5 becomes "  5".
        Dim st As String = ("   " & PageNo.ToString("#,0"))
        st = st.Substring(st.Length - 3)
        PrString(1, 530, "page : " & st)
        PrString(4, 0, "社員コード")
        PrString(4, 100, "氏名")
        PrString(4, 400, "給与")
        ' The four lines draw a frame whose width and height subtract twice the left and top
        ' margins, matching the right and bottom edges only when margins are symmetric.
        prContext.DrawLine(Pens.Black, LeftMargin, TopMargin, LeftMargin + (e.PageBounds.Width - 2 * LeftMargin), TopMargin)
        prContext.DrawLine(Pens.Black, LeftMargin, TopMargin, LeftMargin, TopMargin + (e.PageBounds.Height - 2 * TopMargin))
        prContext.DrawLine(Pens.Black, LeftMargin + (e.PageBounds.Width - 2 * LeftMargin), TopMargin, LeftMargin + (e.PageBounds.Width - 2 * LeftMargin), TopMargin + (e.PageBounds.Height - 2 * TopMargin))
        prContext.DrawLine(Pens.Black, LeftMargin, TopMargin + (e.PageBounds.Height - 2 * TopMargin), LeftMargin + (e.PageBounds.Width - 2 * LeftMargin), TopMargin + (e.PageBounds.Height - 2 * TopMargin))
        ' Reset on every page; pd_PrintPage relies on this value to print the top-of-page
        ' department header.
        LineNo = 6               ' 表示開始行　4行目（見出し行）３行空け

    End Sub


End Class
