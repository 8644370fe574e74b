Imports System.IO
Imports System.Security.Cryptography
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.Web
Public Class Form1

    ''' <summary>
    ''' Captured once when the form is built; every review file is written to this directory, so a
    ''' later change of the working directory does not move the output.
    ''' </summary>
    Dim cpath As String = CurDir()
    Dim sleeptime As String
    Dim keyarray As New ArrayList
    Dim rkeyarray As New ArrayList
    Dim ranarray As New ArrayList
    Dim footer As New ArrayList
    Dim titlek As New ArrayList
    Dim dictionary As New ArrayList
    Dim list As New ArrayList
    Dim appath As String = "01"
    ''' <summary>
    ''' Holds the stored authorization code; approve reads it on each check and overwrites it after
    ''' a successful registration.
    ''' </summary>
    Dim fname As String = "C:\programfilesowl\1.txt"
    ''' <summary>
    ''' Base address that approve extends with the stored code plus ".html" for checks, or with
    ''' "mail.php" for registration.
    ''' </summary>
    Dim ccode As String = "http://license.example/fold1/"


    ''' <summary>
    ''' Both authorization checks run again before every search, and either one may close the form.
    ''' The IsBusy test is needed because RunWorkerAsync throws InvalidOperationException while a
    ''' run is still in progress.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Call approve()
        Call approves()
        If BackgroundWorker1.IsBusy <> True Then
            BackgroundWorker1.RunWorkerAsync(TextBox1.Text)
        End If
    End Sub

    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        ' An empty keyword shows a message and returns normally, so RunWorkerCompleted still sees
        ' no error and shows its completion text.
        Dim keyword As String = e.Argument
        If keyword = "" Then
            MsgBox("キーワードが指定されていません")
            Exit Sub
        End If
        Call rakuten(keyword, "")

    End Sub

    ''' <summary>
    ''' Only UserState is shown; the percentage argument is ignored. This handler runs on the UI
    ''' thread, which is where the status label can be updated.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        ToolStripStatusLabel1.Text = CStr(e.UserState)

    End Sub

    ''' <summary>
    ''' Issues a request and decodes the body with the named encoding into the ByRef argument. Any
    ''' exception, such as a network failure, a non-success HTTP status raised as WebException, or
    ''' an unknown encoding name, returns False and leaves source as it was.
    ''' </summary>
    Public Function getwebpagesource(ByVal URL As String, ByRef source As String, _
            ByVal charCode As String) As Boolean

        Try
            Dim r As System.Net.WebRequest = System.Net.WebRequest.Create(URL)
            Using res As System.Net.HttpWebResponse = CType(r.GetResponse, System.Net.HttpWebResponse)
                Dim s As System.IO.Stream = res.GetResponseStream()
                Dim sr As System.IO.StreamReader = New IO.StreamReader(s, System.Text.Encoding.GetEncoding(charCode))
                source = sr.ReadToEnd()
                sr.Close()
                s.Close()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Function rand() As Integer
        ' The upper bound is 10000, so 10001 bytes are generated. Each byte is added as an Integer
        ' from 0 to 255, and each call appends to ranarray rather than replacing it.
        Dim b(10000) As Byte
        Dim g As New RNGCryptoServiceProvider
        g.GetBytes(b)
        For Each q As Integer In b
            ranarray.Add(q)
        Next


    End Function
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        ' e.Error is set only when an exception escapes DoWork. The early Exit Sub paths in DoWork
        ' and rakuten therefore still end in the success text.
        If e.Error Is Nothing Then
            ToolStripStatusLabel1.Text = "レビューを収集しファイルに出力しました"
        Else
            MessageBox.Show(e.Error.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Stop)
        End If
    End Sub
    ''' <summary>
    ''' Works in two phases. First it reads five search result pages into shop/item pairs; then, for
    ''' each pair, it fetches reviews and appends them to a file named after the keyword. The local
    ''' list hides the form-level field of the same name.
    ''' </summary>
    Private Sub rakuten(ByVal keyword As String, ByVal afrid As String)
        Dim itemId As String
        Dim shopId As String
        Dim source As String = ""
        Dim encodedKeyword As String = HttpUtility.UrlEncode(keyword)
        Dim list As New ArrayList
        ' The page number j is placed in the search path. The fixed bound means at most five
        ' result pages are read, with one second of sleep after each.
        For j As Integer = 1 To 5
            Dim url As String = " http://search.rakuten.co.jp/search/mall/" & encodedKeyword & "/-/f.1-p." & j & "-s.5-sf.0-st.A-v.2"
            '楽天市場での検索
            If getwebpagesource(url, source, "utf-8") = False Then
            Else
                ' The whole page is URL-decoded before matching, so percent-encoded ids inside the
                ' value attribute become plain text the pattern can capture.
                source = HttpUtility.UrlDecode(source)
                ' The value attribute has three slash-separated parts: the leading digits are
                ' dropped, group 1 is the shop id and group 2 is the item id. For example,
                ' "123/shopa/item-9" is stored as "shopa" & Tab & "item-9".
                Dim reg As New System.Text.RegularExpressions.Regex( _
             "<input type=""checkbox"" name=""itemCompare"" value=""[0-9]*?/(.*?)/(.*?)"" id=""[0-9]*?"">", _
             System.Text.RegularExpressions.RegexOptions.Singleline)
                Dim m As System.Text.RegularExpressions.Match = reg.Match(source)
                Do While m.Success
                    ' Pairs whose item part contains 販売終了 are skipped.
                    If m.Groups(2).Value.Contains("販売終了") = True Then
                        m = m.NextMatch()
                    Else
                        list.Add(m.Groups(1).Value & vbTab & m.Groups(2).Value)
                        m = m.NextMatch()
                    End If

                Loop

            End If
            BackgroundWorker1.ReportProgress(2, "楽天市場の商品を検索中")
            System.Threading.Thread.Sleep(1000)
        Next
        ' Runs only after all five pages are read, so pages that fail to download also lead here
        ' if nothing else matched.
        If list.Count = 0 Then
            MsgBox("楽天商品が見つかりません。キーワードを変更してください")
            Exit Sub
        End If
        Dim productNumber As Integer = 1
        Dim writeText As String = ""
        ' Duplicates are not removed. An item found on two result pages has its reviews fetched
        ' and written twice.
        For Each str As String In list
            If str <> "" Then
                ' Every entry was built with exactly one Tab, so indexes 0 and 1 always exist.
                shopId = Split(str, vbTab)(0)
                itemId = Split(str, vbTab)(1)
                Dim reviewstr As String = review(shopId, itemId)
                reviewstr = reviewstr.Replace("〓", "")
                writeText = writeText & reviewstr

            End If
            BackgroundWorker1.ReportProgress(2, productNumber & " 商品目のレビューを収集中")
            productNumber = productNumber + 1
            ' The keyword is split on invalid file-name characters and rejoined with "_", so "a/b"
            ' becomes "a_b.txt". The file opens in append mode for each item, so repeated searches
            ' add to the same file. Clearing writeText afterwards keeps each item from being
            ' written again.
            Dim writer As New StreamWriter(cpath & "\" & String.Join("_", keyword.Split(Path.GetInvalidFileNameChars())) & ".txt", True, System.Text.Encoding.Default)
            writer.Write(writeText)
            writer.Close()
            writeText = ""
            System.Threading.Thread.Sleep(1000)

        Next
        MsgBox("レビューを出力しました")
        BackgroundWorker1.ReportProgress(2, "入力待ちです")
    End Sub
    ''' <summary>
    ''' Reads up to five review pages for one item and returns the accepted review bodies, each
    ''' ended with CrLf. It has no declared return type, so it returns Object, which the caller
    ''' assigns to a String.
    ''' </summary>
    Private Function review(ByVal shopId As String, ByVal itemId As String)
        Dim source2 As String = ""
        Dim reviewresult As String = ""
        For j As Integer = 1 To 5
            ' The address combines shopId and itemId with "_", followed by the page number and
            ' ".1".
            Dim url As String = "http://review.rakuten.co.jp/item/1/" & shopId & "_" & itemId & "/" & j & ".1/"
            ' Review pages are decoded as euc-jp. The first failed page shows an error and stops
            ' the loop, and the reviews collected so far are still returned.
            If getwebpagesource(url, source2, "euc-jp") = True Then
                ' Singleline lets a review body that spans several lines be captured in one match;
                ' the lazy quantifier stops it at the first closing tag.
                Dim reg2 As New System.Text.RegularExpressions.Regex( _
             "<dd class=""text"">(.*?)</dd>", _
             System.Text.RegularExpressions.RegexOptions.Singleline)
                Dim m2 As System.Text.RegularExpressions.Match = reg2.Match(source2)
                Do While m2.Success
                    Dim reviewText As String = m2.Groups(1).Value
                    ' Only this test copy is converted to narrow characters, so full-width digits
                    ' also count toward the five-digit check. The text that is appended is the
                    ' unconverted group value.
                    reviewText = StrConv(reviewText, VbStrConv.Narrow)
                    ' A review is dropped if it has any run of five digits or contains 受注 or 番号.
                    ' For example, "注文12345" is rejected by the digit rule.
                    Dim regd As New System.Text.RegularExpressions.Regex( _
             "[0-9][0-9][0-9][0-9][0-9]", _
             System.Text.RegularExpressions.RegexOptions.Singleline)
                    Dim reg_dat As System.Text.RegularExpressions.Match = regd.Match(reviewText)
                    If reg_dat.Success = False Then
                        If Not reviewText.Contains("受注") Then
                            If Not reviewText.Contains("番号") Then
                                reviewresult = reviewresult & m2.Groups(1).Value & vbCrLf
                            End If
                        End If
                    End If
                    m2 = m2.NextMatch()

                Loop
            Else
                MsgBox("楽天アクセスエラー")
                Exit For
            End If
            ' The one-second pause also follows the last page.
            System.Threading.Thread.Sleep(1000)
        Next
        Return reviewresult

    End Function

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Fills ranarray, then runs the stored-code check followed by the fixed-page check. Either
        ' check can close the form before it is shown.
        Call rand()
        Call approve()
        Call approves()



    End Sub


    Private Sub approves()
        Dim buf As String = ""
        ' Only an exact "ok" body keeps the form open; any other body or a failed request closes
        ' it.
        If (getwebpagesource("http://auth.example/actt/atw.html", buf, "shift_jis")) Then
            If buf = "ok" Then
            Else
                Me.Close()
            End If
        Else
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' When fname exists, its contents are sent as the code and the check passes only on an "ok"
    ''' reply. Otherwise, or on a non-"ok" reply, the user registers an address, receives a code,
    ''' pastes it, and the code is saved once the server answers "ok".
    ''' </summary>
    Private Sub approve()
        Dim existsdata As String = ""
        ' Creating the folder first lets the StreamWriter later create fname inside it.
        If Not System.IO.Directory.Exists("C:\programfilesowl") Then
            System.IO.Directory.CreateDirectory("C:\programfilesowl")
        End If
        Dim webCheksum2 As String = ccode & "mail.php"
        If File.Exists(fname) Then

            Dim br As New IO.StreamReader(fname, System.Text.Encoding.Default)
            existsdata = br.ReadToEnd()
            br.Close()
            Dim buf As String = ""
            If getwebpagesource(ccode & existsdata & ".html", buf, "shift_jis") Then
                If buf = "ok" Then
                    Exit Sub
                Else
                    MsgBox("お使いのソフトウェアは再認証が必要です。再認証の手続きを開始します。")
                    ' InputBox returns "" on Cancel. Pressing OK without editing submits the hint
                    ' text, which fails the address pattern and prompts again.
                    Dim gazz As String = InputBox("認証アドレスを設定して下さい", "認証アドレス設定", "必ず半角英数字で入力して下さい")

                    ' Repeats until the input is empty or passes both checks. The domain test is a
                    ' case-sensitive substring match.
                    Do
                        If gazz = "" Then
                            Exit Do
                        ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(gazz, "\b[-\w.]+[@][-\w.]+\.[-\w]+\b") Then
                            MsgBox("メールアドレスの書式が正しくありません。全角文字は使用できません")
                            gazz = InputBox("認証アドレスを設定して下さい", "認証アドレス設定", "必ず半角英数字で入力して下さい")
                        ElseIf gazz.Contains("yahoo.co.jp") Or gazz.Contains("hotmail.jp") Or gazz.Contains("goo.ne.jp") Or gazz.Contains("infoseek.jp") Or gazz.Contains("excite.co.jp") Then
                            MsgBox("フリーアドレスは使用できません")
                            gazz = InputBox("認証アドレスを設定して下さい", "認証アドレス設定", "必ず半角英数字で入力して下さい")
                        Else
                            Exit Do
                        End If
                    Loop
                    If gazz = "" Then
                        MsgBox("認証アドレスが入力されていません")
                        Me.Close()
                    Else
                        Dim buf2 As String = ""
                        ' The address is appended to the query without URL encoding.
                        If getwebpagesource(webCheksum2 & "?add=" & gazz, buf2, "shift_jis") Then
                            MsgBox("この画面のまま、登録アドレスのメールボックスを確認し、送信されたメールに記載されている文字列をコピーして下さい。コピーができたらOKボタンをクリックしてください。")
                            Dim farrm As String = InputBox("メールに記載されていた認証コードを貼り付けて下さい。", "認証コード", "必ず半角英数字で入力して下さい")
                            If farrm = "" Then
                                MsgBox("認証コードが入力されていません")
                                Me.Close()
                            Else
                                ' Each "%split%" in the pasted code becomes "/", so the code can
                                ' point to a subpath under ccode, and the converted form is what
                                ' gets saved.
                                farrm = farrm.Replace("%split%", "/")
                                If getwebpagesource(ccode & farrm & ".html", buf2, "shift_jis") Then

                                    If buf2 = "ok" Then
                                        ' Append is False, so any earlier code in the file is
                                        ' replaced with the verified one.
                                        Dim file2 As New StreamWriter(fname, False, System.Text.Encoding.Default)
                                        file2.Write(farrm)
                                        file2.Close()
                                        MsgBox("認証が完了いたしました")
                                        Exit Sub
                                    Else
                                        MsgBox("認証コードが正しくありません")
                                        Me.Close()
                                    End If
                                Else
                                    MsgBox("01 インターネットにアクセスできませんでした。認証コードが誤っている可能性があります。原因を調査して再起動して下さい")
                                    Me.Close()
                                End If
                            End If

                        Else
                            MsgBox("02 インターネットにアクセスできませんでした。原因を調査して再起動して下さい。")
                            Me.Close()
                        End If
                    End If

                End If
            Else
                MsgBox("03 インターネットにアクセスできませんでした。原因を調査して再起動して下さい。")
                Me.Close()

            End If

        Else
            ' Repeats the registration flow of the re-authorization branch, but with messages 04
            ' and 05 instead of 01 and 02, so the message number shows which branch failed.
            ' Changes to one flow need to be made in the other as well.
            Dim buf2 As String = ""
            Dim gazz As String = InputBox("認証アドレスを設定して下さい", "認証アドレス設定", "必ず半角英数字で入力して下さい")
            Do
                If gazz = "" Then
                    Exit Do
                ElseIf Not System.Text.RegularExpressions.Regex.IsMatch(gazz, "\b[-\w.]+[@][-\w.]+\.[-\w]+\b") Then
                    MsgBox("メールアドレスの書式が正しくありません。全角文字は使用できません")
                    gazz = InputBox("認証アドレスを設定して下さい", "認証アドレス設定", "必ず半角英数字で入力して下さい")
                ElseIf gazz.Contains("yahoo.co.jp") Or gazz.Contains("hotmail.jp") Or gazz.Contains("goo.ne.jp") Or gazz.Contains("infoseek.jp") Or gazz.Contains("excite.co.jp") Then
                    MsgBox("フリーアドレスは使用できません")
                    gazz = InputBox("認証アドレスを設定して下さい", "認証アドレス設定", "必ず半角英数字で入力して下さい")
                Else
                    Exit Do
                End If
            Loop
            If gazz = "" Then
                MsgBox("認証アドレスが入力されていません")
                Me.Close()
            Else
                If getwebpagesource(webCheksum2 & "?add=" & gazz, buf2, "shift_jis") Then
                    MsgBox("この画面のまま、登録アドレスのメールボックスを確認し、送信されたメールに記載されている文字列をコピーして下さい。コピーができたらOKボタンをクリックしてください。")
                    Dim farrm As String = InputBox("メールに記載されていた認証コードを貼り付けて下さい。", "認証コード", "必ず半角英数字で入力して下さい")
                    If farrm = "" Then
                        MsgBox("認証コードが入力されていません")
                        Me.Close()
                    Else
                        farrm = farrm.Replace("%split%", "/")
                        If getwebpagesource(ccode & farrm & ".html", buf2, "shift_jis") Then
                            If buf2 = "ok" Then
                                Dim file2 As New StreamWriter(fname, False, System.Text.Encoding.Default)
                                file2.Write(farrm)
                                file2.Close()
                                MsgBox("認証が完了いたしました")
                                Exit Sub
                            Else
                                MsgBox("認証コードが正しくありません")
                                Me.Close()
                            End If
                        Else
                            MsgBox("04 インターネットにアクセスできませんでした。認証コードが誤っている可能性があります。原因を調査して再起動して下さい。")
                            Me.Close()
                        End If
                    End If

                Else
                    MsgBox("05 インターネットにアクセスできませんでした。原因を調査して再起動して下さい。")
                    Me.Close()

                End If
            End If

        End If

    End Sub



End Class
