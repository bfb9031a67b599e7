Imports 百度贴吧相册下载工具_By_RalleVan

''' <summary>
''' Drives a real Form1 as a user does, against the stand-in of stubs/ on a free loopback port. Windows Forms
''' under Mono wants one thread, so these tests stay in one class and run one at a time.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ' Albums in the stand-in's name order; its pages hold two entries, so both the album list and 甲 span pages.
    Private ReadOnly albums As New Dictionary(Of String, String()) From {
        {"丙", {"c1", "c2"}}, {"乙", {"b1"}}, {"甲", {"a1", "a2", "a3", "a4", "a5"}}}
    Private ReadOnly root As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    Private ReadOnly barFolder As String = Path.Combine(Application.StartupPath, "t吧")
    Private ReadOnly listener As HttpListener
    Private ReadOnly form As New Form1

    Public Sub New()
        For Each album In albums
            Directory.CreateDirectory(Path.Combine(root, "t", album.Key))
            For Each picID In album.Value
                File.WriteAllText(Path.Combine(root, "t", album.Key, picID & ".jpg"), "picture " & picID)
            Next
        Next
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        listener = TiebaServer.Server.Start(root, port)
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & port)
        form.Show()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
        listener.Stop()
        Directory.Delete(root, True)
        If Directory.Exists(barFolder) Then Directory.Delete(barFolder, True)
    End Sub

    Private Sub Analyse(ByVal forum As String)
        form.TextBox1.Text = forum
        form.Button1.PerformClick()
    End Sub

    ' Raises the control's own double-click, so that the form's Handles clause runs.
    Private Shared Sub DoubleClick(ByVal list As ListBox)
        GetType(Control).GetMethod("OnMouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance) _
            .Invoke(list, New Object() {New MouseEventArgs(MouseButtons.Left, 2, 5, 5, 0)})
    End Sub

    ' Runs onTick at each message pump while the action blocks, until onTick returns True.
    Private Shared Sub WhilePumping(ByVal action As Action, ByVal onTick As Func(Of Boolean))
        Using timer As New Timer With {.Interval = 1}
            AddHandler timer.Tick, Sub() If onTick() Then timer.Stop()
            timer.Start()
            action()
        End Using
    End Sub

    ' Runs the action, closing the message box that it shows, and returns the box's text.
    Private Function MessageOf(ByVal action As Action) As String
        Dim message As String = Nothing
        WhilePumping(action,
                     Function()
                         Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f IsNot form)
                         If box Is Nothing Then Return False
                         message = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box)
                         box.Close()
                         Return True
                     End Function)
        Return message
    End Function

    ' Double-clicks the list while no page can be fetched, and returns the message shown.
    Private Function DownloadWhileUnreachable(ByVal list As ListBox) As String
        Dim served As IWebProxy = WebRequest.DefaultWebProxy
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:1")
        Try
            Return MessageOf(Sub() DoubleClick(list))
        Finally
            WebRequest.DefaultWebProxy = served
        End Try
    End Function

    Private Function Downloaded(ByVal album As String) As String()
        Dim folder As String = Path.Combine(barFolder, album)
        If Not Directory.Exists(folder) Then Return New String() {}
        Return Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f) & "=" & File.ReadAllText(f)).OrderBy(Function(f) f).ToArray()
    End Function

    Private Function Served(ByVal album As String, Optional ByVal count As Integer = -1) As String()
        Dim pictures() As String = albums(album)
        If count < 0 Then count = pictures.Length
        Return Enumerable.Range(1, count).Select(Function(n) n & ".jpg=picture " & pictures(n - 1)).OrderBy(Function(f) f).ToArray()
    End Function

    Private Sub AssertIdle()
        Assert.Equal("分析", form.Button1.Text)
        Assert.Equal("空闲", form.ToolStripStatusLabel1.Text)
        Assert.True(form.TextBox1.Enabled AndAlso form.ListBox1.Enabled AndAlso form.ListBox2.Enabled)
    End Sub

    <Fact>
    Public Sub AnalysisListsEveryAlbumOverSeveralPages()
        Analyse("t")
        Assert.Equal({"贴吧名称：t吧", "相册总数：3", "图片总数：8", "", ">>双击下载所有图片<<"}, form.ListBox1.Items.Cast(Of String)())
        Assert.Equal({"丙(2)", "乙(1)", "甲(5)"}, form.ListBox2.Items.Cast(Of String)())
    End Sub

    <Fact>
    Public Sub UnknownForumEnteredWithEnterShowsTheError()
        Dim message As String = MessageOf(Sub()
                                              form.TextBox1.Text = "nothing"
                                              GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance) _
                                                  .Invoke(form.TextBox1, New Object() {New KeyPressEventArgs(ControlChars.Cr)})
                                          End Sub)
        Assert.StartsWith("分析错误", message)
        Assert.Empty(form.ListBox1.Items)
        Assert.Empty(form.ListBox2.Items)
    End Sub

    <Fact>
    Public Sub DoubleClickOnAnAlbumDownloadsIt()
        Analyse("t")
        form.ListBox2.SelectedIndex = -1
        DoubleClick(form.ListBox2)
        Assert.False(Directory.Exists(barFolder))
        form.ListBox2.SelectedIndex = 2
        ' A page that can't be fetched stops the download with a message, and a later try gets every picture.
        Assert.StartsWith("下载错误", DownloadWhileUnreachable(form.ListBox2))
        AssertIdle()
        DoubleClick(form.ListBox2)
        Assert.Equal(Served("甲"), Downloaded("甲"))
        Assert.Empty(Downloaded("丙"))
        AssertIdle()
    End Sub

    <Fact>
    Public Sub DoubleClickOnTheSummaryLineDownloadsEveryAlbum()
        Analyse("t")
        form.ListBox1.SelectedIndex = 4
        Assert.StartsWith("下载错误", DownloadWhileUnreachable(form.ListBox1))
        AssertIdle()
        DoubleClick(form.ListBox1)
        For Each album In albums.Keys
            Assert.Equal(Served(album), Downloaded(album))
        Next
        AssertIdle()
    End Sub

    <Fact>
    Public Sub CancelStopsTheDownload()
        Analyse("t")
        form.ListBox2.SelectedIndex = 2
        ' 取消 is clicked once the second picture has begun.
        WhilePumping(Sub() DoubleClick(form.ListBox2),
                     Function()
                         If Not File.Exists(Path.Combine(barFolder, "甲", "2.jpg")) Then Return False
                         form.Button1.PerformClick()
                         Return True
                     End Function)
        Dim kept() As String = Downloaded("甲")
        Assert.InRange(kept.Length, 1, 4)
        Assert.Equal(Served("甲", kept.Length), kept)
        AssertIdle()
    End Sub

    <Fact>
    Public Sub ToFolderNameKeepsNamesUsableAsFolders()
        Dim toFolderName As MethodInfo = GetType(Form1).GetMethod("ToFolderName", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim folder As Func(Of String, String) = Function(name) toFolderName.Invoke(form, New Object() {name})
        Assert.Equal("a_b", folder("a/b"))
        Assert.Equal("__", folder(".."))
        Assert.Equal("v1.0", folder("v1.0"))
        Assert.Equal("", folder(""))
    End Sub

End Class
