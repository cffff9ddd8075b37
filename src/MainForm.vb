' Merges the top-level JPEG photos of a chosen folder into composite JPEGs, putting each group of
' four photos into quadrants or each pair side by side with a quarter turn. The folder handler
' counts the photos and enables the run button. The run handler sorts the list, creates a
' timestamped output folder, splits the list into groups and hands each group to the merge
' function. The run handler must set the output folder and the size flag before any merge, because
' the merge reads both fields. The size and group choices persist in application settings and are
' restored on load.
Imports System
Imports System.Drawing
Imports System.Drawing.Color
Imports System.Drawing.Imaging

Public Class MainForm

    ''' <summary>
    ''' Chooses the canvas size: True selects index 1 of iX and iY, False selects index 0; it is
    ''' copied from ChkBox just before merging.
    ''' </summary>
    Private bIsKgSize As Boolean = True
    ''' <summary>
    ''' Canvas widths in pixels, paired by index with iY, so index 0 gives 1432 by 1074 and index 1
    ''' gives 1636 by 1227.
    ''' </summary>
    Private iX() As Integer = {1432, 1636}
    Private iY() As Integer = {1074, 1227}
    ''' <summary>
    ''' Set at the start of each merge from bIsKgSize and used for every size computed in that
    ''' merge.
    ''' </summary>
    Private iIdx As Integer
    ''' <summary>
    ''' Timestamped output folder built by the run handler; each merge saves into it.
    ''' </summary>
    Private strOutFolder As String

    '------------------------------------------------------------------------------
    '　写真格納フォルダ選択ボタンがクリックされたときの処理。
    '
    '　（機能）選択ダイアログをフォルダ選択モードで出し、選択したフォルダの
    '  対象写真数を表示する。
    '
    ' （戻り値）
    ' （注意）
    '------------------------------------------------------------------------------
    Private Sub SelectBtn_Click(sender As System.Object, e As System.EventArgs) Handles SelectBtn.Click
        ' ユーザにフォルダを選択させるためのダイアログ。
        Dim FBD As New FolderBrowserDialog()

        FBD.Description = "結合元写真群の入ったフォルダを指定してください。"
        FBD.RootFolder = System.Environment.SpecialFolder.Desktop
        ' フォルダを作成を指示するボタンが表示される
        FBD.ShowNewFolderButton = True
        ' [OK]ボタンがクリックされたとき、選択されたフォルダを表示する
        If FBD.ShowDialog(Me) = DialogResult.OK Then
            FolderTBox.Text = FBD.SelectedPath
            ' 写真対象枚数の表示を更新
            Dim files As String() = IO.Directory.GetFiles(FolderTBox.Text, "*.jpg", IO.SearchOption.TopDirectoryOnly)
            ' Counts files matching *.jpg directly in the folder; the run handler lists them
            ' again, so this count is for display only.
            StatLbl.Text = "写真数：" + files.Length.ToString
            ' 以降、"DoBtn_Click()"でボタンが押された時のディレクトリ生成を行う
            DoBtn.Enabled = True
        End If
    End Sub

    '------------------------------------------------------------------------------
    '　写真連結を行う処理
    '
    '　（機能）・渡された写真を1枚の画像に結合してファイル出力する
    '　
    ' （戻り値）成功（true) 失敗(false)
    ' （注意）
    '------------------------------------------------------------------------------
    Private Function bMergeJpg(ByRef sPic As String(), ByVal iCnt As Integer) As Boolean
        ' 書式タイプの検出
        If bIsKgSize Then
            iIdx = 1
        Else
            iIdx = 0
        End If
        ' メモリ上にJPEG画像を結合するためのオフスクリーン（Bitmap）を用意する
        ' ここでは希望する結合パターンを用紙サイズで切り出す
        Using img As New Bitmap(iX(iIdx), iY(iIdx))
            ' オフスクリーンオブジェクトを作成して、結合元画像の描画
            Using g As Graphics = Graphics.FromImage(img)

                ' The layout follows the same radio button that set the group size, so a group
                ' never holds more photos than the layout has cells.
                If RBtn4.Checked Then
                    '4枚切り出しセット
                    '１枚目
                    Using imgSrc0 As Image = Image.FromFile(sPic(0))
                        ' Each photo is stretched into its cell whatever its aspect; on the 1636
                        ' by 1227 canvas a cell is 818 by 613 pixels, with the right column
                        ' starting at x 819 and the lower row at y 614.
                        g.DrawImage(imgSrc0, 0, 0, iX(iIdx) \ 2, iY(iIdx) \ 2)
                    End Using
                    ' In a short final group, the cells that have no photo are left undrawn.
                    If sPic.Length > 1 Then
                        Using imgSrc1 As Image = Image.FromFile(sPic(1))
                            g.DrawImage(imgSrc1, iX(iIdx) \ 2 + 1, 0, iX(iIdx) \ 2, iY(iIdx) \ 2)
                        End Using
                    End If
                    If sPic.Length > 2 Then
                        Using imgSrc2 As Image = Image.FromFile(sPic(2))
                            g.DrawImage(imgSrc2, 0, iY(iIdx) \ 2 + 1, iX(iIdx) \ 2, iY(iIdx) \ 2)
                        End Using
                    End If
                    If sPic.Length > 3 Then
                        Using imgSrc3 As Image = Image.FromFile(sPic(3))
                            g.DrawImage(imgSrc3, iX(iIdx) \ 2 + 1, iY(iIdx) \ 2 + 1, iX(iIdx) \ 2, iY(iIdx) \ 2)
                        End Using
                    End If
                Else
                    '2枚切り出しセット
                    '１枚目
                    Using imgSrc0 As Image = Image.FromFile(sPic(0))
                        ' 特殊書式レイアウト対応のため回転して描画
                        imgSrc0.RotateFlip(RotateFlipType.Rotate90FlipNone)
                        ' The quarter turn swaps the photo's width and height, so a landscape shot
                        ' fills a column half the canvas wide and its full height, 818 by 1227 on
                        ' the larger canvas.
                        g.DrawImage(imgSrc0, 0, 0, iX(iIdx) \ 2, iY(iIdx))
                        ' 後処理不要のため廃棄
                    End Using
                    If sPic.Length > 1 Then
                        Using imgSrc1 As Image = Image.FromFile(sPic(1))
                            ' 特殊書式レイアウト対応のため回転して描画
                            imgSrc1.RotateFlip(RotateFlipType.Rotate90FlipNone)
                            g.DrawImage(imgSrc1, iX(iIdx) \ 2 + 1, 0, iX(iIdx) \ 2, iY(iIdx))
                            ' 後処理不要のため廃棄
                        End Using
                    End If
                End If

            End Using
            ' jpgファイルをファイル出力する
            img.Save(IO.Path.Combine(strOutFolder, "img" + iCnt.ToString + ".jpg"), ImageFormat.Jpeg)
        End Using
        ' The function only returns True; a missing or unreadable photo or a failed save raises an
        ' exception that reaches the run handler's Catch.
        Return True
    End Function

    '------------------------------------------------------------------------------
    '　対象写真の連結指示ボタン（②作成）がクリックされた時の処理。
    '
    '　（機能）・写真を2枚or4枚単位で連結する
    '　
    ' （戻り値）
    ' （注意）
    '------------------------------------------------------------------------------
    Private Sub DoBtn_Click(sender As System.Object, e As System.EventArgs) Handles DoBtn.Click
        Dim iAllFiles As Integer
        Dim iCycle As Integer
        Dim iOutFiles As Integer

        ' Both buttons stay disabled during the run so the folder and output cannot change midway;
        ' every exit enables them again, and an error is shown in place of the closing message.
        DoBtn.Enabled = False
        SelectBtn.Enabled = False
        Try
            ' DateTime型にフォーマットを指定して文字列に変換して、出力先フォルダ名を構成する
            strOutFolder = IO.Path.Combine(FolderTBox.Text, "out" + Date.Now.ToString("yyyyMMdd_HHmmss"))
            ' The list is read again here, so photos added or removed since selection are reflected.
            ' With no photos iOutFiles is 0, nothing is merged, and the empty output folder remains.
            Dim files As String() = IO.Directory.GetFiles(FolderTBox.Text, "*.jpg", IO.SearchOption.TopDirectoryOnly)
            ' Sorting fixes which photos share a composite: with a.jpg, B.jpg and c.jpg in groups
            ' of two, a and B form img0 and c alone forms img1.
            Array.Sort(files, StringComparer.OrdinalIgnoreCase)
            ' 出力先フォルダの存在を調査する
            If IO.Directory.Exists(strOutFolder) Then
                ' 存在する場合、上書き確認のメッセージボックスを出す
                Dim res As DialogResult = MessageBox.Show("出力フォルダが存在しますが、上書きしますか？", "上書き確認", MessageBoxButtons.YesNoCancel)
                ' The folder name changes each second, so this mostly arises when the run is
                ' repeated within the same second; only Yes continues, and it writes over the
                ' same-named files.
                If res <> DialogResult.Yes Then
                    ' Noとキャンセルの場合は処理を終える
                    DoBtn.Enabled = True
                    SelectBtn.Enabled = True
                    ' Exit Sub skips the re-enabling after End Try, so the buttons are restored
                    ' just above.
                    Exit Sub
                End If
            End If
            'ディレクトリの生成
            IO.Directory.CreateDirectory(strOutFolder)
            If RBtn4.Checked Then
                iCycle = 4
            Else
                iCycle = 2
            End If
            iAllFiles = files.Length
            ' Rounds up so a partial group still yields a file: 9 photos in groups of 4 give (9 +
            ' 3) \ 4 = 3 composites, the last holding one photo.
            iOutFiles = (iAllFiles + (iCycle - 1)) \ iCycle

            ' グローバル変数にチェックボックスの状態をコピー
            bIsKgSize = ChkBox.Checked
            ' 画像一括設定の次回起動時のための設定値を保存
            If RBtn4.Checked = True Then
                My.Settings.pIsNum4 = True
            Else
                My.Settings.pIsNum4 = False
            End If
            My.Settings.Save()

            PBar.Minimum = 0
            ' The bar advances once per composite, so it reaches this maximum exactly when the
            ' loop ends.
            PBar.Maximum = iOutFiles
            PBar.Value = 0
            For ii As Integer = 0 To iOutFiles - 1
                Dim jj As Integer
                jj = 0
                ' 循環係数(4 or 2)でくくった対象ファイル数を超えない最大数をカウントする
                For kk As Integer = ii * iCycle To ii * iCycle + (iCycle - 1)
                    ' Only indexes inside the file list count, so jj equals iCycle for every group but
                    ' possibly the last, and is never 0 since ii stays below iOutFiles.
                    If kk < files.Length Then
                        ' ファイルが存在すれば書き込みループの終了インデックス用カウンタを増やす
                        jj += 1
                    End If
                Next kk
                ' 取得したファイル数に応じて配列の動的確保
                Dim tmpfiles(jj - 1) As String

                ' 構成するファイル名を代入する
                For kk As Integer = 0 To jj - 1
                    ' Group ii takes photos from index ii * iCycle onward; with 9 photos in groups
                    ' of 4, group 2 takes only index 8.
                    tmpfiles(kk) = files(ii * iCycle + kk)
                Next kk
                '---------------------------------------------------------------------------
                bMergeJpg(tmpfiles, ii)
                PBar.Value += 1
            Next ii
            MsgBox(CStr(iOutFiles) + "枚の写真の結合が完了しました。")
        Catch ex As Exception
            MsgBox("写真の結合に失敗しました。" + vbCrLf + ex.Message, MsgBoxStyle.Exclamation)
        End Try
        DoBtn.Enabled = True
        SelectBtn.Enabled = True
    End Sub

    '------------------------------------------------------------------------------
    '　ハガキサイズのチェックボックスを変更チェック時の処理
    '
    '　（機能）
    '　
    ' （戻り値）
    ' （注意）設定情報を保存
    '------------------------------------------------------------------------------
    Private Sub ChkBox_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles ChkBox.CheckedChanged
        ' チェックボックスの状態を保存
        My.Settings.pIsKgSize = ChkBox.Checked
        ' Saving at once keeps the choice even if no run follows.
        My.Settings.Save()
    End Sub

    '------------------------------------------------------------------------------
    '　メインウィンドウがオープンする時の処理
    '
    '　（機能）前回起動時の設定を復帰する
    '
    '
    ' （戻り値）
    ' （注意）
    '------------------------------------------------------------------------------
    Private Sub MainForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' ハガキサイズチェックの復元
        ChkBox.Checked = My.Settings.pIsKgSize
        ' 4枚単位切り出しのチェック
        If My.Settings.pIsNum4 Then
            RBtn4.Checked = True
        Else
            RBtn2.Checked = True
        End If
    End Sub
End Class
