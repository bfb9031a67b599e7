' Lists a forum's photo albums and downloads their images. The analyse button pages through the
' album list and collects album names and picture counts into parallel arrays, then shows the
' totals and one entry per album. Double-clicking the total entry downloads every album;
' double-clicking an album entry downloads only that one. Each download pages through the album,
' pulls out picture IDs and saves the images as numbered JPEG files under a folder per forum and
' album. Button1's caption is the shared run state: "取消" while downloading, and "分析" when idle or
' after a cancel, which the download loops check after each file.
Imports System.Net
Imports System.Text.RegularExpressions
Imports System.IO

Public Class Form1


    ''' <summary>
    ''' Holds the most recent page text, written by DownloadString and read by the regex steps that
    ''' follow each call.
    ''' </summary>
    Dim HtmlCode As String
    Dim ImageLink As String
    Dim Link As String
    Dim BarName As String = ""
    ''' <summary>
    ''' Page and filename are strings used as counters: Page + 1 adds numerically, turning "1" into
    ''' 2, and concatenation then puts "2" into the URL or file name.
    ''' </summary>
    Dim Page As String
    Dim filename As String
    Dim errnum As String
    ''' <summary>
    ''' These arrays are filled in parallel by the analyse step, so index i of each describes the
    ''' same album; both download handlers read them by that index.
    ''' </summary>
    Dim albumName() As String
    Dim albumPicNum() As String
    Dim client As New WebClient
    Dim matches As MatchCollection
    ''' <summary>
    ''' Finish is cleared before each asynchronous download and set by DownloadFileCallback or by
    ''' form disposal. DownloadErr records whether the last completed download failed.
    ''' </summary>
    Dim Finish As Boolean
    Dim Found As Boolean
    Dim DownloadErr As Boolean

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If Button1.Text = "分析" Then
            ListBox1.Items.Clear()
            ListBox2.Items.Clear()
            albumName = Nothing
            albumPicNum = Nothing
            Page = 1
            ' These counters run across all pages, so each match grows the arrays by one slot with
            ' ReDim Preserve instead of restarting at each page.
            Dim nameCount As String = 0
            Dim picNumCount As String = 0
            Try
                ' Requests page 1, 2, 3 and so on, and stops at the first page with no albumName
                ' entry.
                Do
                    Found = False
                    Link = "http://tieba.baidu.com/" + TextBox1.Text + "/tupian/view/" + Page
                    DownloadString(Link)
                    If Page = 1 Then
                        ' The forum name is read only from the first page and is reused for the
                        ' download URLs and the folder name.
                        BarName = Regex.Match(HtmlCode, "(?<=var forumName = "").*?(?="";)").Value
                    End If
                    ' Captures the text between albumName:" and the next ", ; the lazy .*? stops
                    ' each match at the first closing quote.
                    Found = Regex.IsMatch(HtmlCode, "(?<=albumName:"").*?(?="",)")
                    If Found Then
                        matches = Regex.Matches(HtmlCode, "(?<=albumName:"").*?(?="",)")
                        For index As Integer = 0 To matches.Count - 1
                            ReDim Preserve albumName(nameCount)
                            albumName(nameCount) = matches(index).Value
                            nameCount = nameCount + 1
                        Next
                        matches = Regex.Matches(HtmlCode, "(?<=albumPicNum:"").*?(?="",)")
                        For index As Integer = 0 To matches.Count - 1
                            ReDim Preserve albumPicNum(picNumCount)
                            albumPicNum(picNumCount) = matches(index).Value
                            picNumCount = picNumCount + 1
                        Next
                    End If
                    Page = Page + 1
                Loop Until Found = False
                Dim Num As Integer
                ' If no album was found, albumPicNum is still Nothing and Length throws, which
                ' lands in the Catch and shows the error box. A non-numeric count fails CDbl the
                ' same way.
                For index As Integer = 0 To albumPicNum.Length - 1
                    Num = Num + CDbl(albumPicNum(index))
                Next
                ListBox1.Items.Add("贴吧名称：" + BarName + "吧")
                ListBox1.Items.Add("相册总数：" & albumName.Length)
                ListBox1.Items.Add("图片总数：" & Num)
                ListBox1.Items.Add("")
                ListBox1.Items.Add(">>双击下载所有图片<<")
                For index As Integer = 0 To albumName.Length - 1
                    ListBox2.Items.Add(albumName(index) + "(" + albumPicNum(index) + ")")
                Next
            Catch ex As Exception
                MsgBox("分析错误！可能是网络连接异常，该贴吧不存在，或该贴吧没有相册！")
            End Try
        ElseIf Button1.Text = "取消" Then
            ' Changing the caption is the cancel signal: the download loops see "分析" after the
            ' current file finishes and stop.
            client.CancelAsync()
            Button1.Text = "分析"
        End If


    End Sub

    ''' <summary>
    ''' Puts the page text in HtmlCode instead of returning it. Errors are swallowed by On Error
    ''' Resume Next, so a failed request leaves HtmlCode as Nothing.
    ''' </summary>
    Private Sub DownloadString(ByVal address As String)
        On Error Resume Next
        Dim html As String = client.DownloadString(address)
        HtmlCode = html
        client.Dispose()
    End Sub

    Private Sub ListBox1_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDoubleClick
        If ListBox1.SelectedItem = ">>双击下载所有图片<<" Then
            Button1.Text = "取消"
            TextBox1.Enabled = False
            ListBox1.Enabled = False
            ListBox2.Enabled = False
            ListBox1.Capture = False
            Dim barFolder As String = Application.StartupPath + "\" + ToFolderName(BarName) + "吧"
            Directory.CreateDirectory(barFolder)
            ' Albums are handled in array order, and picture numbering restarts at 1 for each
            ' album folder.
            For Index As Integer = 0 To albumName.Length - 1
                Dim albumFolder As String = barFolder + "\" + ToFolderName(albumName(Index))
                Directory.CreateDirectory(albumFolder)
                Page = 1
                filename = 1
                Do
                    Found = False
                    Link = "http://tieba.baidu.com/" + BarName + "/tupian/getalbum/" + albumName(Index) + "/" + Page
                    DownloadString(Link)
                    If HtmlCode Is Nothing Then
                        MsgBox("下载错误！可能是网络连接异常！")
                        GoTo AllDone
                    End If
                    ' Picture IDs sit between picID: ' and the next ', and each one becomes one
                    ' image URL.
                    Found = Regex.IsMatch(HtmlCode, "(?<=picID: ').*?(?=',)")
                    If Found Then
                        matches = Regex.Matches(HtmlCode, "(?<=picID: ').*?(?=',)")
                        For picIndex As Integer = 0 To matches.Count - 1
                            errnum = 0
                            ImageLink = "http://imgsrc.baidu.com/forum/mpic/item/" + matches(picIndex).Value + ".jpg"
                            On Error Resume Next
                            ' Makes at most two tries per picture. If the first fails, errnum
                            ' becomes 1 and DownloadErr keeps the loop going; if the second fails,
                            ' errnum becomes 2 and Exit Do stops it. A success exits after one
                            ' try.
                            Do
                                ToolStripStatusLabel1.Text = filename & "/" & albumPicNum(Index) & "," & (Index + 1) & "/" & albumName.Length & "," & errnum
                                ToolStripProgressBar1.Value = 0
                                DownloadFileAndWait(ImageLink, albumFolder + "\" + filename + ".jpg")
                                ' After a cancel, the partly written file is deleted and both the
                                ' page and album loops are left through the labels.
                                If Button1.Text = "分析" Then
                                    Kill(albumFolder + "\" + filename + ".jpg")
                                    GoTo PageDone
                                End If
                                errnum = errnum + 1
                                If errnum > 1 Then Exit Do
                            Loop While DownloadErr
                            ' The counter advances even when both tries failed, so a missed
                            ' picture leaves a gap in the numbering.
                            filename = filename + 1
                        Next
PageDone:
                        If Button1.Text = "分析" Then GoTo AllDone
                    End If
                    Page = Page + 1
                Loop Until Found = False
            Next
AllDone:
            Button1.Text = "分析"
            ToolStripStatusLabel1.Text = "空闲"
            ToolStripProgressBar1.Value = 0
            TextBox1.Enabled = True
            ListBox1.Enabled = True
            ListBox2.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Replaces every character that is invalid in a file name with an underscore. A name made only
    ''' of spaces and dots also has its dots replaced, so "..." becomes "___"; an empty name is
    ''' returned unchanged.
    ''' </summary>
    Private Function ToFolderName(ByVal name As String) As String
        For Each c As Char In Path.GetInvalidFileNameChars()
            name = name.Replace(c, "_"c)
        Next
        If name <> "" AndAlso name.Trim(New Char() {" "c, "."c}) = "" Then
            name = name.Replace("."c, "_"c)
        End If
        Return name
    End Function

    ''' <summary>
    ''' Blocks the caller until DownloadFileCallback sets Finish. It pumps messages with DoEvents
    ''' so the cancel button and progress bar keep working. Only one file is in flight at a time.
    ''' </summary>
    Private Sub DownloadFileAndWait(ByVal Address As String, ByVal FileName As String)
        Dim URL As System.Uri = New System.Uri(Address)
        Finish = False
        ' Handlers are attached for this call only and removed after the wait, so they never pile
        ' up across downloads.
        AddHandler client.DownloadFileCompleted, AddressOf DownloadFileCallback
        AddHandler client.DownloadProgressChanged, AddressOf DownloadProgressCallback
        On Error Resume Next
        client.DownloadFileAsync(URL, FileName)
        ' Sleep plus DoEvents keeps the form responsive while waiting, so the cancel click and
        ' progress updates are processed during the download.
        While Not Finish
            Threading.Thread.Sleep(10)
            Application.DoEvents()
        End While
        RemoveHandler client.DownloadFileCompleted, AddressOf DownloadFileCallback
        RemoveHandler client.DownloadProgressChanged, AddressOf DownloadProgressCallback
        client.Dispose()
    End Sub

    Private Sub DownloadFileCallback(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)
        Finish = True
        If e.Error IsNot Nothing Then
            DownloadErr = True
        Else
            DownloadErr = False
        End If
    End Sub

    Private Sub DownloadProgressCallback(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        ' Maximum is set before Value so the new value stays within the bar's range.
        ToolStripProgressBar1.Maximum = e.TotalBytesToReceive
        ToolStripProgressBar1.Value = e.BytesReceived
    End Sub

    ''' <summary>
    ''' Releases the polling loop in DownloadFileAndWait when the form closes mid-download.
    ''' </summary>
    Private Sub Form1_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Finish = True
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        ' Enter acts like the button. During a download, TextBox1 is disabled, so this path can
        ' only start an analysis.
        If e.KeyChar = ControlChars.Cr Then
            Button1_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub TextBox1_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TextBox1.MouseClick
        TextBox1.SelectAll()
    End Sub

    Private Sub ListBox2_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox2.MouseDoubleClick
        ' Clicking below the last item gives -1, which would fail as an array index.
        If ListBox2.SelectedIndex < 0 Then Exit Sub
        Dim album As String = albumName(ListBox2.SelectedIndex)
        Page = 1
        filename = 1
        Button1.Text = "取消"
        TextBox1.Enabled = False
        ListBox1.Enabled = False
        ListBox2.Enabled = False
        ListBox2.Capture = False
        ' The forum folder is created first, and then the album folder inside it.
        Dim albumFolder As String = Application.StartupPath + "\" + ToFolderName(BarName) + "吧\" + ToFolderName(album)
        Directory.CreateDirectory(Application.StartupPath + "\" + ToFolderName(BarName) + "吧")
        Directory.CreateDirectory(albumFolder)
        Do
            Found = False
            Link = "http://tieba.baidu.com/" + BarName + "/tupian/getalbum/" + album + "/" + Page
            DownloadString(Link)
            If HtmlCode Is Nothing Then
                MsgBox("下载错误！可能是网络连接异常！")
                Exit Do
            End If
            Found = Regex.IsMatch(HtmlCode, "(?<=picID: ').*?(?=',)")
            If Found Then
                matches = Regex.Matches(HtmlCode, "(?<=picID: ').*?(?=',)")
                For picIndex As Integer = 0 To matches.Count - 1
                    errnum = 0
                    ImageLink = "http://imgsrc.baidu.com/forum/mpic/item/" + matches(picIndex).Value + ".jpg"
                    On Error Resume Next
                    Do
                        ' Status reads current file number / album picture count, retry count. It
                        ' uses the same retry and cancel flow as the all-albums download.
                        ToolStripStatusLabel1.Text = filename + "/" + albumPicNum(ListBox2.SelectedIndex) + "," + errnum
                        ToolStripProgressBar1.Value = 0
                        DownloadFileAndWait(ImageLink, albumFolder + "\" + filename + ".jpg")
                        If Button1.Text = "分析" Then
                            Kill(albumFolder + "\" + filename + ".jpg")
                            GoTo PageDone
                        End If
                        errnum = errnum + 1
                        If errnum > 1 Then Exit Do
                    Loop While DownloadErr
                    filename = filename + 1
                Next
PageDone:
                If Button1.Text = "分析" Then Exit Do
            End If
            Page = Page + 1
        Loop Until Found = False
        Button1.Text = "分析"
        ToolStripStatusLabel1.Text = "空闲"
        ToolStripProgressBar1.Value = 0
        TextBox1.Enabled = True
        ListBox1.Enabled = True
        ListBox2.Enabled = True
    End Sub

End Class
