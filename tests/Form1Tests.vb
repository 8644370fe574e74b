' The licence check and the review collection through Form1, against the stand-in server.
Public Class Form1Tests
    Implements IClassFixture(Of StandIn)

    ''' <summary>
    ''' The address prompt is shown again after each refused address, so it recurs in the expected
    ''' list below.
    ''' </summary>
    Const AddressPrompt = "認証アドレスを設定して下さい"
    ''' <summary>
    ''' Collects the status label's text at each ProgressChanged, as raised on the test thread while
    ''' Collect pumps messages.
    ''' </summary>
    ReadOnly progress As New List(Of String)

    <Fact>
    Public Sub TheLicenceCheckOnLoadClosesTheWindowWhenRefused()
        ' The empty answer to the address prompt makes the form report a missing address and close
        ' itself.
        Using form As New Form1(), dialogs As New Dialogs("")
            form.Show()
            Assert.Equal({AddressPrompt, "認証アドレスが入力されていません"}, dialogs.Shown)
            Assert.True(form.IsDisposed)
        End Using
        Using form As New Form1(), dialogs As New Dialogs("not-an-address", "me@yahoo.co.jp", "me@company.example", "code1234")
            form.Show()
            Assert.Equal({AddressPrompt, "メールアドレスの書式が正しくありません。全角文字は使用できません",
                          AddressPrompt, "フリーアドレスは使用できません",
                          AddressPrompt, "この画面のまま、登録アドレスのメールボックスを確認し、送信されたメールに記載されている文字列をコピーして下さい。コピーができたらOKボタンをクリックしてください。",
                          "メールに記載されていた認証コードを貼り付けて下さい。", "認証コードが正しくありません"}, dialogs.Shown)
            Assert.True(form.IsDisposed)
        End Using
        ' A refused check must leave no licence file behind.
        Assert.False(File.Exists("C:\programfilesowl\1.txt"))
    End Sub

    ' Begun behind the licence check, as Button1 does once it passes; the worker may touch no control.
    Private Function Collect(keyword As String, ParamArray expected() As String) As String
        ' Deleting the file first keeps one left by an earlier run from passing the test.
        Dim output = Path.Combine(CurDir(), keyword & ".txt")
        File.Delete(output)
        Using form As New Form1(), dialogs As New Dialogs()
            AddHandler form.BackgroundWorker1.ProgressChanged, Sub(sender, e) progress.Add(form.ToolStripStatusLabel1.Text)
            ' Any control touched from the worker thread now throws.
            Control.CheckForIllegalCrossThreadCalls = True
            ' Creating the handle without Show skips Load and its licence check, while still
            ' letting the worker's events reach this thread.
            Dim handle = form.Handle
            form.TextBox1.Text = keyword
            form.BackgroundWorker1.RunWorkerAsync(form.TextBox1.Text)
            Do While form.BackgroundWorker1.IsBusy
                Application.DoEvents()
                Thread.Sleep(50)
            Loop
            Assert.Equal(expected, dialogs.Shown)
            Assert.Equal("レビューを収集しファイルに出力しました", form.ToolStripStatusLabel1.Text)
            ' Nothing means no output file was written.
            Return If(File.Exists(output), File.ReadAllText(output), Nothing)
        End Using
    End Function

    <Fact>
    Public Sub TheReviewsOfEachProductOnSaleAreWrittenLessTheFilteredOnes()
        Assert.Equal(
            "保温力が高く、朝入れたお茶が夕方まで温かいです。" & vbCrLf & "軽くて持ち運びやすいです。" & vbCrLf & "1000円安く買えました。" & vbCrLf &
            "子供が毎日学校に持って行っています。" & vbCrLf & "肩ひもが丈夫です。" & vbCrLf & "届くまで３日かかりました。" & vbCrLf,
            Collect("水筒", "レビューを出力しました"))
        ' Distinct drops the repeats of a status that is set more than once.
        Assert.Equal({"楽天市場の商品を検索中", "1 商品目のレビューを収集中", "2 商品目のレビューを収集中", "入力待ちです"}, progress.Distinct())
    End Sub

    <Theory>
    <InlineData("", "キーワードが指定されていません")>
    <InlineData("傘", "楽天商品が見つかりません。キーワードを変更してください")>
    Public Sub NoKeywordOrNoProductsWritesNothing(keyword As String, message As String)
        Assert.Null(Collect(keyword, message))
    End Sub
End Class
