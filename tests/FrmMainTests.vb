' Drives frmMain as Sub Main creates it. Modal boxes are answered from a Windows Forms Timer.
Public Class FrmMainTests
    Implements IDisposable

    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly source As String = Path.Combine(folder, "points.txt")
    Private ReadOnly form As New frmMain

    Public Sub New()
        Directory.CreateDirectory(folder)
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Directory.Delete(folder, True)
    End Sub

    ' A line of the point list: fields c1, c2, ... with a Japanese name as field 3.
    Private Shared Function Row(columns As Integer, name As String) As String
        ' Builds fields numbered from 1 and puts the name in place of field 3, so Row(4, "X")
        ' gives "c1,c2,X,c4".
        Return String.Join(",", Enumerable.Range(1, columns).Select(Function(i) If(i = 3, name, "c" & i)))
    End Function

    ' What the tool should make of a line: the same fields but 11 and 16.
    Private Shared Function Converted(line As String) As String
        Return String.Join(",", line.Split(","c).Where(Function(f, i) i <> 10 AndAlso i <> 15))
    End Function

    Private Sub WriteSource(ParamArray lines As String())
        ' The trailing CRLF is added only when there are lines, so an empty ParamArray leaves a
        ' zero-byte file, which the 0-column case relies on.
        File.WriteAllText(source, String.Join(vbCrLf, lines) & If(lines.Length > 0, vbCrLf, ""), Text.Encoding.GetEncoding(932))
    End Sub

    Private Function Written(name As String) As String()
        ' Reads with Encoding.Default, not the code page WriteSource uses, so comparing names
        ' depends on the machine's default encoding.
        Return File.ReadAllLines(Path.Combine(folder, name), Text.Encoding.Default)
    End Function

    ''' <summary>
    ''' Walks depth-first and yields each control before its descendants, so controls nested inside
    ''' a dialog's panels are found too.
    ''' </summary>
    Private Shared Iterator Function AllControls(parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandChild In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function

    ' Clicks the button and returns "caption: message" of each box it opened (Mono's message box keeps
    ' its message in msgbox_text); a file dialog is given chosenPath.
    Private Function Press(button As Button, Optional chosenPath As String = Nothing) As List(Of String)
        Dim boxes As New List(Of String)
        ' A Windows Forms timer ticks on the UI thread, so it still fires inside the modal message
        ' loop that blocks PerformClick below.
        Dim answerer As New Timer With {.Interval = 100}
        AddHandler answerer.Tick,
            Sub()
                ' The list is a snapshot, because closing a box changes Application.OpenForms
                ' while it is being enumerated.
                For Each box In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form AndAlso f.Visible).ToList()
                    ' Where the field does not exist, GetField returns Nothing and the ?. gives
                    ' Nothing, so only the caption is recorded.
                    Dim message = box.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(box)
                    boxes.Add(box.Text & If(message Is Nothing, "", ": " & message))
                    If chosenPath IsNot Nothing Then
                        ' The dialog's file name entry is found as its first editable (DropDown)
                        ' combo box.
                        AllControls(box).OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = chosenPath
                    End If
                    ' Clicking the accept button confirms a dialog; a box without one is simply
                    ' closed.
                    If box.AcceptButton Is Nothing Then box.Close() Else box.AcceptButton.PerformClick()
                Next
            End Sub
        answerer.Start()
        ' Returns only after every modal box it opened has been answered and closed.
        button.PerformClick()
        ' Disposing stops the timer, so it cannot answer boxes opened by a later call.
        answerer.Dispose()
        Return boxes
    End Function

    <Fact>
    Public Sub StartShowsTheEmptyWindow()
        Assert.Equal("SEIKO　アルペンリザルトポイントリスト変換ツール", form.Text)
        Assert.Equal("", form.txtFilePath.Text)
        Assert.True(form.txtFilePath.ReadOnly)
        Assert.Equal({"▼", "変　換", "終　了"}, {form.cmdFileOpen.Text, form.cmdConv.Text, form.cmdEnd.Text})
    End Sub

    <Fact>
    Public Sub ChoosingAFilePutsItsPathInTheBox()
        WriteSource(Row(30, "山田太郎"))
        ' Only the file dialog should open; no message box follows the choice.
        Assert.Single(Press(form.cmdFileOpen, source))
        Assert.Equal(source, form.txtFilePath.Text)
        Assert.Equal(Application.StartupPath, form.OpenFileDialog1.InitialDirectory)
        Assert.Equal("選手ファイル(*.txt)|*.txt|すべてのファイル(*.*)|*.*", form.OpenFileDialog1.Filter)
    End Sub

    <Theory>
    <InlineData(30)>
    <InlineData(20)>
    Public Sub ConvertDropsFields11And16IntoANewFileBesideTheSource(columns As Integer)
        Dim names = {"山田太郎", "佐藤花子", "鈴木一郎"}
        WriteSource(names.Select(Function(n) Row(columns, n)).ToArray())
        Dim expected = names.Select(Function(n) Converted(Row(columns, n))).ToArray()
        form.txtFilePath.Text = source

        Assert.Equal({"処理終了: 変換処理が終了しました。"}, Press(form.cmdConv))
        Assert.Equal(expected, Written("points_seiko.txt"))
        Assert.Equal(columns - 2, Written("points_seiko.txt")(0).Split(","c).Length)
        ' After three rows the label shows processed / total, and the progress bar is back at
        ' zero.
        Assert.Equal("3 / 3", form.lblCount.Text)
        Assert.Equal(0, form.pBar.Value)

        ' Occupying the output name makes the next conversion write to points_seiko(1).txt and
        ' leave this file unchanged.
        File.WriteAllText(Path.Combine(folder, "points_seiko.txt"), "earlier")
        Press(form.cmdConv)
        Assert.Equal(expected, Written("points_seiko(1).txt"))
        Assert.Equal({"earlier"}, Written("points_seiko.txt"))
    End Sub

    <Fact>
    Public Sub ConvertReadsASourceOfAnyExtensionThatAnotherProgramHasOpen()
        WriteSource(Row(30, "山田太郎"))
        Dim csv = Path.ChangeExtension(source, "csv")
        File.Move(source, csv)
        form.txtFilePath.Text = csv
        ' The editor holds the file for writing and shares only reading, so the conversion
        ' succeeds only if it opens the source in a way that tolerates another writer.
        Using editor As New FileStream(csv, FileMode.Open, FileAccess.ReadWrite, FileShare.Read)
            Assert.Equal({"処理終了: 変換処理が終了しました。"}, Press(form.cmdConv))
        End Using
        Assert.Equal({Converted(Row(30, "山田太郎"))}, Written("points_seiko.txt"))
    End Sub

    <Fact>
    Public Sub ClicksDuringAConversionWaitForIt()
        ' 200 rows give the progress bar intermediate values that the 1 ms timer can catch.
        WriteSource(Enumerable.Repeat(Row(30, "山田太郎"), 200).ToArray())
        form.txtFilePath.Text = source
        Dim clicker As New Timer With {.Interval = 1}
        AddHandler clicker.Tick,
            Sub()
                ' A value strictly between 0 and Maximum means a conversion is running; the clicks
                ' below land in the middle of it.
                If form.pBar.Value = 0 OrElse form.pBar.Value = form.pBar.Maximum Then Exit Sub
                clicker.Stop()
                form.cmdConv.PerformClick()
                form.cmdEnd.PerformClick()
            End Sub
        clicker.Start()
        Assert.Equal({"処理終了: 変換処理が終了しました。"}, Press(form.cmdConv))
        clicker.Dispose()
        Assert.False(form.IsDisposed)
        Assert.Equal(200, Written("points_seiko.txt").Length)
        ' Exactly two files means the clicks during the conversion did not start a second one
        ' writing points_seiko(1).txt.
        Assert.Equal({"points.txt", "points_seiko.txt"}, Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
    End Sub

    <Theory>
    <InlineData(28, "変換の必要のないファイル、もしくは変換済みファイルです。")>
    <InlineData(25, "ファイルの形式が正しくありません。")>
    <InlineData(0, "ファイルの形式が正しくありません。")>
    Public Sub ConvertRefusesAFirstLineOfAnotherColumnCount(columns As Integer, message As String)
        ' Zero columns writes an empty file, which must give the same format error as a 25-field
        ' line.
        WriteSource(If(columns = 0, {}, {Row(columns, "山田太郎")}))
        form.txtFilePath.Text = source
        Assert.Equal({"ファイル形式エラー: " & message}, Press(form.cmdConv))
        ' A refused file produces no output file.
        Assert.Equal({"points.txt"}, Directory.GetFiles(folder).Select(AddressOf Path.GetFileName))
    End Sub

    <Fact>
    Public Sub ConvertRefusesAMissingFileAndAnEmptyPathBox()
        ' With an empty path box no box opens at all.
        Assert.Empty(Press(form.cmdConv))
        form.txtFilePath.Text = source
        ' The missing-file box uses the form's title as its caption.
        Assert.Equal({form.Text & ": 指定ファイルが存在しません。"}, Press(form.cmdConv))
        Assert.Empty(Directory.GetFiles(folder))
    End Sub

    <Fact>
    Public Sub ABlankLineEndsTheFileAndEmptyFieldsKeepTheirPlace()
        ' Row(30, "") already leaves field 3 empty; removing "c2" empties field 2 as well, giving
        ' "c1,,,c4,...".
        Dim withEmptyFields = Row(30, "").Replace("c2,", ",")
        WriteSource(withEmptyFields, "", Row(30, "佐藤花子"))
        form.txtFilePath.Text = source
        Press(form.cmdConv)
        Assert.Equal({Converted(withEmptyFields)}, Written("points_seiko.txt"))
        Assert.StartsWith("c1,,,c4,", Written("points_seiko.txt")(0))
        ' A Maximum of 1 shows that only the line before the blank line was counted.
        Assert.Equal(1, form.pBar.Maximum)
    End Sub

    <Fact>
    Public Sub EndClosesTheWindow()
        form.cmdEnd.PerformClick()
        Assert.True(form.IsDisposed)
    End Sub
End Class
