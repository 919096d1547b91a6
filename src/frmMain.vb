''' <summary>
''' Converts a comma-separated player text file into a new file whose lines keep only some of the
''' fields. The user picks a file through cmdFileOpen. cmdConv then counts its lines with
''' GetProgressMax to size the progress bar and runs ConvData. ConvData uses the first line to
''' choose the layout, picks an unused output name beside the source, and writes every line through
''' TrimRecord. Both readers decode Shift-JIS and open with shared read-write access, so a file
''' another program still holds open can be read.
''' </summary>
Public Class frmMain

    <STAThread()> Shared Sub Main()
        Application.Run(New frmMain)
    End Sub


    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

    End Sub

    Private Sub cmdFileOpen_Click(sender As System.Object, e As System.EventArgs) Handles cmdFileOpen.Click
        With OpenFileDialog1
            .InitialDirectory = Application.StartupPath
            .Filter = "選手ファイル(*.txt)|*.txt|すべてのファイル(*.*)|*.*"
            If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                txtFilePath.Text = .FileName
            End If
        End With
    End Sub

    Private Sub cmdConv_Click(sender As System.Object, e As System.EventArgs) Handles cmdConv.Click
        Dim sPath As String
        sPath = txtFilePath.Text
        ' An empty path box returns without any message; a non-empty path that IsFile rejects gets
        ' one.
        If txtFilePath.Text = "" Then Exit Sub
        If IsFile(sPath) = False Then
            MessageBox.Show("指定ファイルが存在しません。", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        Cursor = System.Windows.Forms.Cursors.WaitCursor
        ' The line count is taken before conversion so that one PerformStep per written line ends
        ' at Maximum.
        pBar.Maximum = GetProgressMax(sPath)
        ' The form is disabled while the loop lets it repaint, so no click can start a second
        ' conversion or close the window in the middle of one.
        Me.Enabled = False
        ConvData(sPath)
        Me.Enabled = True
        Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub cmdEnd_Click(sender As System.Object, e As System.EventArgs) Handles cmdEnd.Click
        Me.Close()
    End Sub

    Private Function GetProgressMax(ByVal FullPath As String) As Integer
        Dim iMax As Integer
        Dim sLine As String
        Dim fs As System.IO.FileStream
        Dim sr As System.IO.StreamReader

        iMax = 0
        fs = New System.IO.FileStream(FullPath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
        sr = New System.IO.StreamReader(fs, System.Text.Encoding.GetEncoding("Shift-JIS"))
        Do
            sLine = sr.ReadLine
            ' In VB an empty line compares equal to Nothing, so counting stops at the first blank
            ' line as well as at end of file.
            If sLine = Nothing Then Exit Do
            iMax = iMax + 1
        Loop
        'クリーンアップ
        sr.Close()
        fs.Close()

        Return iMax
    End Function

    Private Sub ConvData(ByVal sPath As String)
        Dim iFlg As Integer
        Dim sLine As String
        Dim fs As System.IO.FileStream
        Dim sr As System.IO.StreamReader
        Dim i As Integer
        Dim wFilePath As String
        Dim FLNO As Integer
        Dim sRecord As String

        Try
            fs = New System.IO.FileStream(sPath, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
            sr = New System.IO.StreamReader(fs, System.Text.Encoding.GetEncoding("Shift-JIS"))

            sLine = sr.ReadLine
            ' Only the first line decides the layout for the whole file. Counts 18 and 28 are what
            ' TrimRecord produces from 20 and 30 fields after dropping two, so such a file is
            ' treated as already converted.
            Select Case GetArgc(sLine, ",")
                Case 18, 28
                    '変換済みファイルである
                    MessageBox.Show("変換の必要のないファイル、もしくは変換済みファイルです。", "ファイル形式エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    iFlg = 0
                Case 30
                    iFlg = 1
                Case 20
                    iFlg = 2
                Case Else
                    iFlg = 0
                    MessageBox.Show("ファイルの形式が正しくありません。", "ファイル形式エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Select

            If iFlg > 0 Then
                ' For C:\data\a.txt this tries C:\data\a_seiko.txt, then a_seiko(1).txt,
                ' a_seiko(2).txt and so on, until Dir returns an empty string for the name.
                wFilePath = System.IO.Path.ChangeExtension(sPath, Nothing) & "_seiko.txt"
                While Dir(wFilePath) <> ""
                    i = i + 1
                    wFilePath = System.IO.Path.ChangeExtension(sPath, Nothing) & "_seiko(" & i.ToString & ").txt"
                End While

                ' FLNO stays 0 until a file number is taken here, which lets the Catch block close
                ' the output only when it was opened.
                FLNO = FreeFile()
                FileOpen(FLNO, wFilePath, OpenMode.Output)
                ' As in GetProgressMax, a blank line ends the loop, so the two counts stay in
                ' step.
                Do While sLine <> Nothing
                    Application.DoEvents()
                    sRecord = TrimRecord(sLine, iFlg)
                    PrintLine(FLNO, sRecord)
                    pBar.PerformStep()
                    ' Shows progress such as "3 / 10".
                    lblCount.Text = pBar.Value.ToString & " / " & pBar.Maximum.ToString
                    lblCount.Refresh()
                    sLine = sr.ReadLine
                Loop
                FileClose(FLNO)
                MessageBox.Show("変換処理が終了しました。", "処理終了", MessageBoxButtons.OK, MessageBoxIcon.Information)
                ' The bar is reset only after a successful run; after an error it keeps its last
                ' value.
                pBar.Value = 0
            End If
        Catch ex As Exception
            If FLNO > 0 Then FileClose(FLNO)
            MessageBox.Show(ex.Message, "ファイル変換エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            'クリーンアップ
            If Not sr Is Nothing Then sr.Close()
            If Not fs Is Nothing Then fs.Close()
        End Try
    End Sub

    Private Function TrimRecord(ByVal sRecord As String, ByVal iFlg As Integer) As String
        Dim i As Integer
        Dim w As String
        Dim wMaxPart As Integer
        Dim wRec As String

        wRec = ""

        Select Case iFlg
            Case 1
                wMaxPart = 30
            Case 2
                wMaxPart = 20
            Case Else
                wMaxPart = 0
        End Select

        ' Fields 11 and 16 are skipped, so 30 fields become 28 and 20 become 18. Any other flag
        ' gives wMaxPart 0 and an empty result.
        For i = 1 To wMaxPart
            If i <> 11 And i <> 16 Then
                w = GetArgv(sRecord, CShort(i), ",")
                If wRec = "" Then
                    wRec = w
                Else
                    wRec = wRec & "," & w
                End If
            End If
        Next

        TrimRecord = wRec
    End Function
End Class
