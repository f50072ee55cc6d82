' Runs a full-screen internet TV browser built on the Windows Media Player control. On load it
' downloads a comma-separated channel list, fills the shared ChannelArray indexed by channel id,
' fetches missing logo bitmaps and lists the distinct categories of the "INTERNETTV" type. After
' that, keyboard input drives everything through ProcessCmdKey, which walks a three-level guide
' (category, subcategory, channel) by enabling one list at a time. Picking a channel starts its
' media link, shows its logo and details, and reports the pick to a counter endpoint. Focus is
' kept on txtkey so that keys reach ProcessCmdKey and no list handles them on its own.
Imports System
Imports System.IO
Imports System.Net
Imports System.Drawing
Imports System.Windows.Forms
Imports WMPLib
''' <summary>
''' The form is both the entry point and the only window; the listed handlers and ProcessCmdKey hold
''' its state through the enabled flags of the three lists and the visibility of pnlGuide.
''' </summary>
Public Class internettv
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <STAThread()> _
    Public Shared Sub Main()
        ' Runs the default instance from My.Forms, so other code that uses My.Forms.internettv
        ' reaches this same window.
        Application.Run(My.Forms.internettv)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#End Region

    '-----------------------------------------------------------
    Private Sub internettv_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Leaving fullscreen and clearing the URL stops playback before the form is disposed; any
        ' error during teardown is ignored.
        Try
            InternettvPlayer.fullScreen = False
            InternettvPlayer.URL = ""
            Me.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    '-----------------------------------------------------------
    Private Sub internettv_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing


    End Sub
    '-----------------------------------------------------------
    Private Sub internettv_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            Dim webclient As New System.Net.WebClient
            Dim i, j As Short
            Dim found As Boolean
            Dim textline As String = "not done"
            globals.theType = "INTERNETTV"
            ' The list is saved as freeiptv.csv in the current directory, replacing any earlier
            ' copy; if the download fails, the outer Catch skips the rest of the load and the form
            ' opens with empty lists.
            webclient.DownloadFile("http://www.channellist.example/channels.php", "freeiptv.csv")
            Dim MyStream As New StreamReader("freeiptv.csv")
            ' VB compares Nothing as equal to "", so the loop ends at the first blank line or at
            ' end of file, whichever comes first.
            While textline <> ""
                textline = MyStream.ReadLine
                If textline <> "" Then
                    ' The count rises for every non-blank line, even a row that is later skipped
                    ' or fails to parse, so maxchannels is the number of lines read, not the
                    ' number of entries stored.
                    maxchannels += 1
                    Dim ItemArray() As String = Split(textline, ",")
                    ' A row needs at least two fields and a non-empty channel name to be stored.
                    If UBound(ItemArray) > 0 AndAlso ItemArray(1) <> "" Then
                        Try
                            Dim MyFile As New FileInfo(ItemArray(1) + ".BMP")
                            ' An existing logo is kept as is; a missing one is downloaded only
                            ' when its name resolves inside the working folder.
                            If MyFile.Exists Then
                            ElseIf IsInWorkingFolder(ItemArray(1) + ".BMP") Then
                                webclient.DownloadFile("http://www.channellist.example/content/logos/" + ItemArray(1) + ".BMP", ItemArray(1) + ".BMP")
                            End If

                            ' The first column, converted to a number, is the array slot. A
                            ' non-numeric first column throws here, and the inner Catch drops only
                            ' that row.
                            With ChannelArray(Int(ItemArray(0)))
                                ' Split on "," means a comma inside any field shifts the columns.
                                ' Fields beyond index 16 are ignored. The last field is read
                                ' first, so a short row throws before any field is written.
                                .description = ItemArray(16)
                                ' The id equals the slot index, which lets the item text built
                                ' later lead back to this entry.
                                .id = CInt(ItemArray(0))
                                .channelname = ItemArray(1)
                                .medialink = ItemArray(2)
                                .url = ItemArray(3)
                                .bitrate = ItemArray(4)
                                .longname = ItemArray(5)
                                .type = ItemArray(6)
                                .category = ItemArray(7)
                                .subcategory = ItemArray(8)
                                .length = ItemArray(9)
                                .stars = ItemArray(10)
                                .rated = ItemArray(11)
                                .dateadded = ItemArray(12)
                                .dateupdated = ItemArray(13)
                                .login = ItemArray(14)
                                .password = ItemArray(15)
                            End With
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End While
            MyStream.Close()
            ' Sets the source of the welcome sound on the separate SoundPlayer control.
            Me.SoundPlayer.URL = "http://www.channellist.example/content/program/welcome.wav"

            ' The player fills the form less a margin of 10 pixels in width and 30 in height; the
            ' Resize handler repeats this.
            Me.InternettvPlayer.Width = Me.Width - 10
            Me.InternettvPlayer.Height = Me.Height - 30
            ' Builds the distinct category list from entries 1 through maxchannels whose type
            ' matches, keeping first-seen order; the inner loop is a linear duplicate check.
            For i = 1 To maxchannels
                If ChannelArray(i).type = theType Then
                    found = False
                    For j = 0 To lstCategory.Items.Count - 1
                        If lstCategory.Items(j) = ChannelArray(i).category Then
                            found = True
                        End If
                    Next
                    If found = False Then
                        lstCategory.Items.Add(ChannelArray(i).category)
                    End If
                End If
            Next
            ' If no entry matched, the list is empty and setting the index throws, so the welcome
            ' video and focus below are skipped.
            lstCategory.SelectedIndex = 0
            InternettvPlayer.URL = "http://www.channellist.example/welcome-internettv.wmv"
            txtkey.Focus()
        Catch ex As Exception

        End Try
    End Sub
    '-----------------------------------------------------------
    Private Sub InternettvPlayer_StatusChange(ByVal sender As Object, ByVal e As System.EventArgs) Handles InternettvPlayer.StatusChange

        Try
            ' Mirrors the player's status text in the status strip on each change.
            ToolStripStatusLabel1.Text = InternettvPlayer.status
        Catch ex As Exception

        End Try
    End Sub

    'ON ARROW KEYS MOVE AROUND LISTS AND MENUS

    '-----------------------------------------------------------
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' NOW is the active guide level: 1 for categories, 2 for subcategories, 3 for channels.
        ' When no single list is enabled it stays 0 and no level branch runs.
        Dim NOW As Short
        Dim i, j As Short
        Dim found As Boolean
        Try
            ' The result stays False, so after the handling below the key goes on to the focused
            ' control as normal.
            ProcessCmdKey = False
            If lstCategory.Enabled = True And lstSubCategory.Enabled = False And lstItem.Enabled = False Then NOW = 1
            If lstCategory.Enabled = False And lstSubCategory.Enabled = True And lstItem.Enabled = False Then NOW = 2
            If lstCategory.Enabled = False And lstSubCategory.Enabled = False And lstItem.Enabled = True Then NOW = 3
            Select Case keyData
                Case Keys.F
                    ' Fullscreen is entered only while something is playing; a second F always
                    ' leaves it.
                    If InternettvPlayer.fullScreen = False Then
                        If InternettvPlayer.playState = WMPPlayState.wmppsPlaying Then
                            InternettvPlayer.fullScreen = True
                        End If
                    Else
                        InternettvPlayer.fullScreen = False
                        ToolStripStatusLabel1.Text = "Returned from fullscreen"
                        txtkey.Focus()
                    End If
                ' The first Escape hides the guide; with the guide already hidden, Escape stops
                ' playback and disposes the form.
                Case Keys.Escape
                    InternettvPlayer.fullScreen = False
                    If pnlGuide.Visible = True Then
                        pnlGuide.Visible = False
                    Else
                        InternettvPlayer.URL = ""
                        Me.Dispose()
                    End If
                Case Keys.Enter, Keys.Execute          'SELECT ITEM, OPEN LIST 
                    ' When the guide is hidden, Enter only shows it; the next Enter acts on the
                    ' active level.
                    If pnlGuide.Visible = False Then
                        pnlGuide.Visible = True
                    Else
                        Select Case NOW
                            Case 1
                                ' Rebuilds the subcategories of the selected category, keeping
                                ' only distinct values, then moves the active level down to the
                                ' subcategory list.
                                lstSubCategory.Items.Clear()
                                For i = 1 To maxchannels
                                    If ChannelArray(i).type = theType And lstCategory.SelectedItem = ChannelArray(i).category Then
                                        found = False
                                        For j = 0 To lstSubCategory.Items.Count - 1
                                            If lstSubCategory.Items(j) = ChannelArray(i).subcategory Then
                                                found = True
                                            End If
                                        Next
                                        If found = False Then
                                            lstSubCategory.Items.Add(ChannelArray(i).subcategory)
                                        End If
                                    End If
                                Next
                                ' This assumes the selected category has at least one subcategory;
                                ' an empty list throws and the catch ends key handling.
                                lstSubCategory.SelectedIndex = 0
                                lstCategory.Enabled = False
                                lstSubCategory.Enabled = True
                            Case 2
                                lstItem.Items.Clear()
                                For i = 1 To maxchannels
                                    If ChannelArray(i).type = theType And lstCategory.SelectedItem = ChannelArray(i).category And lstSubCategory.SelectedItem = ChannelArray(i).subcategory Then
                                        ' The item text is "id:channelname longname". For example,
                                        ' id 7, name "ABC" and long name "News" give "7:ABC News".
                                        lstItem.Items.Add(ChannelArray(i).id & ":" & ChannelArray(i).channelname & " " & ChannelArray(i).longname)
                                    End If
                                Next
                                lstItem.SelectedIndex = 0
                                lstCategory.Enabled = False
                                lstSubCategory.Enabled = False
                                lstItem.Enabled = True
                            Case 3
                                Dim MyWebClient As New System.Net.WebClient
                                ' Splitting on ":" and taking element 0 gives back the id, "7" in
                                ' the example, even when the name itself contains a colon.
                                Dim ItemArray() As String = Split(lstItem.SelectedItem, ":")
                                ' Playback starts before the logo and labels are updated, so an
                                ' error in the steps that follow leaves the new channel playing.
                                Me.InternettvPlayer.URL = ChannelArray(CShort(ItemArray(0))).medialink

                                ' The logo is loaded only when its file name resolves inside the
                                ' working folder.
                                If IsInWorkingFolder(ChannelArray(CShort(ItemArray(0))).channelname + ".BMP") Then
                                    Dim MyBitmap As New Bitmap(ChannelArray(CShort(ItemArray(0))).channelname + ".BMP")
                                    ' Disposing the old image releases its bitmap, and its file
                                    ' lock, before the new one replaces it.
                                    imgLogo.Image.Dispose()
                                    imgLogo.Image = MyBitmap
                                End If

                                lblChannelName.Text = ChannelArray(CShort(ItemArray(0))).channelname
                                ' Reports the selected id to the counter endpoint; the response
                                ' overwrites countid.txt each time.
                                MyWebClient.DownloadFile("http://www.channellist.example/channelcount.php?countid=" & ItemArray(0), "countid.txt")
                                lblLongname.Text = ChannelArray(CShort(ItemArray(0))).longname
                                lblURL.Text = ChannelArray(CShort(ItemArray(0))).url
                                lblDescription.Text = ChannelArray(CShort(ItemArray(0))).description
                                pnlGuide.Visible = False
                        End Select
                    End If
                ' Right works like Enter on the active level, except that it also shows the guide
                ' and acts at once, even if the guide was hidden.
                Case Keys.Right
                    pnlGuide.Visible = True
                    Select Case NOW
                        Case 1
                            lstSubCategory.Items.Clear()
                            For i = 1 To maxchannels
                                If ChannelArray(i).type = theType And lstCategory.SelectedItem = ChannelArray(i).category Then
                                    found = False
                                    For j = 0 To lstSubCategory.Items.Count - 1
                                        If lstSubCategory.Items(j) = ChannelArray(i).subcategory Then
                                            found = True
                                        End If
                                    Next
                                    If found = False Then
                                        lstSubCategory.Items.Add(ChannelArray(i).subcategory)
                                    End If
                                End If
                            Next
                            lstSubCategory.SelectedIndex = 0
                            lstCategory.Enabled = False
                            lstSubCategory.Enabled = True
                        Case 2
                            lstItem.Items.Clear()
                            For i = 1 To maxchannels
                                If ChannelArray(i).type = theType And lstCategory.SelectedItem = ChannelArray(i).category And lstSubCategory.SelectedItem = ChannelArray(i).subcategory Then
                                    lstItem.Items.Add(ChannelArray(i).id & ":" & ChannelArray(i).channelname & " " & ChannelArray(i).longname)
                                End If
                            Next
                            lstItem.SelectedIndex = 0
                            lstCategory.Enabled = False
                            lstSubCategory.Enabled = False
                            lstItem.Enabled = True
                        Case 3
                            Dim MyWebClient As New System.Net.WebClient
                            Dim ItemArray() As String = Split(lstItem.SelectedItem, ":")
                            Me.InternettvPlayer.URL = ChannelArray(CShort(ItemArray(0))).medialink
                            If IsInWorkingFolder(ChannelArray(CShort(ItemArray(0))).channelname + ".BMP") Then
                                Dim MyBitmap As New Bitmap(ChannelArray(CShort(ItemArray(0))).channelname + ".BMP")
                                imgLogo.Image.Dispose()
                                imgLogo.Image = MyBitmap
                            End If

                            lblChannelName.Text = ChannelArray(CShort(ItemArray(0))).channelname
                            lblLongname.Text = ChannelArray(CShort(ItemArray(0))).longname
                            lblURL.Text = ChannelArray(CShort(ItemArray(0))).url
                            MyWebClient.DownloadFile("http://www.channellist.example/channelcount.php?countid=" & ItemArray(0), "countid.txt")
                            lblDescription.Text = ChannelArray(CShort(ItemArray(0))).description
                            pnlGuide.Visible = False
                    End Select
                ' Left only changes which list is enabled, so the lists keep their contents and
                ' selections; at the category level it does nothing.
                Case Keys.Left
                    pnlGuide.Visible = True
                    Select Case NOW
                        Case 1
                        Case 2
                            lstCategory.Enabled = True
                            lstSubCategory.Enabled = False
                            lstItem.Enabled = False
                        Case 3
                            lstItem.Enabled = False
                            lstSubCategory.Enabled = True
                            lstCategory.Enabled = False
                    End Select
                Case Keys.Up
                    pnlGuide.Visible = True
                    Select Case NOW
                        Case 1
                            ' The checks keep the index at 0 or above, and they skip the move when
                            ' nothing is selected.
                            If lstCategory.SelectedItem <> Nothing And lstCategory.SelectedIndex > 0 Then
                                lstCategory.SelectedIndex = lstCategory.SelectedIndex - 1
                            End If
                        Case 2
                            If lstSubCategory.SelectedItem <> Nothing And lstSubCategory.SelectedIndex > 0 Then
                                lstSubCategory.SelectedIndex = lstSubCategory.SelectedIndex - 1
                            End If
                        Case 3
                            If lstItem.SelectedItem <> Nothing And lstItem.SelectedIndex > 0 Then
                                lstItem.SelectedIndex = lstItem.SelectedIndex - 1
                            End If
                    End Select
                Case Keys.Down
                    pnlGuide.Visible = True
                    Select Case NOW
                        Case 1
                            ' The upper bound check keeps the index at Items.Count - 1 or below.
                            If lstCategory.SelectedItem <> Nothing And lstCategory.SelectedIndex < lstCategory.Items.Count - 1 Then
                                lstCategory.SelectedIndex = lstCategory.SelectedIndex + 1
                            End If
                        Case 2
                            If lstSubCategory.SelectedItem <> Nothing And lstSubCategory.SelectedIndex < lstSubCategory.Items.Count - 1 Then
                                lstSubCategory.SelectedIndex = lstSubCategory.SelectedIndex + 1
                            End If
                        Case 3
                            If lstItem.SelectedItem <> Nothing And lstItem.SelectedIndex < lstItem.Items.Count - 1 Then
                                lstItem.SelectedIndex = lstItem.SelectedIndex + 1
                            End If
                    End Select
            End Select
            ' Focus goes back to txtkey after every key, so later keys still reach this form's
            ' handling first.
            txtkey.Focus()
            Return ProcessCmdKey
        Catch ex As Exception

        End Try
    End Function
    '-----------------------------------------------------------
    Private Sub lstCategory_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCategory.GotFocus
        ' ProcessCmdKey returns False, so a focused list would also react to arrow keys on its
        ' own; sending focus back to txtkey prevents this double move.
        txtkey.Focus()
    End Sub
    '-----------------------------------------------------------
    Private Sub lstSubCategory_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSubCategory.GotFocus
        txtkey.Focus()
    End Sub
    '-----------------------------------------------------------
    Private Sub lstItem_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstItem.GotFocus
        ' Same reason as for lstCategory: the channel list must not keep keyboard focus.
        txtkey.Focus()
    End Sub
    '-----------------------------------------------------------
    Private Sub pnlGuide_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlGuide.Paint

    End Sub
    '-----------------------------------------------------------
    Private Sub lblDescription_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblDescription.Click

    End Sub
    '-----------------------------------------------------------
    Private Sub internettv_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Keeps the player sized to the form with the same margins used at load.
        Me.InternettvPlayer.Width = Me.Width - 10
        Me.InternettvPlayer.Height = Me.Height - 30
    End Sub
    '-----------------------------------------------------------
    Private Sub InternettvPlayer_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles InternettvPlayer.Enter
        ' Shows the guide whenever the player control receives focus.
        pnlGuide.Show()
    End Sub
    '-----------------------------------------------------------
    Private Sub txtkey_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtkey.LostFocus
        ' Takes focus back at once, so txtkey keeps keyboard focus as long as the form is active.
        txtkey.Focus()
    End Sub
    '-----------------------------------------------------------
    Private Shared Function IsInWorkingFolder(ByVal fileName As String) As Boolean
        ' Resolves fileName against the current directory and reports whether the result stays
        ' inside it. For example, with the base C:\app\, the name ABC.BMP gives C:\app\ABC.BMP and
        ' returns True, while ..\ABC.BMP gives C:\ABC.BMP and returns False.
        Dim baseDir As String = Path.GetFullPath(Directory.GetCurrentDirectory())
        ' The trailing separator keeps a sibling such as C:\apple\ from passing the prefix test
        ' for C:\app.
        If Not baseDir.EndsWith(Path.DirectorySeparatorChar.ToString()) Then baseDir &= Path.DirectorySeparatorChar
        Dim fullPath As String = Path.GetFullPath(Path.Combine(baseDir, fileName))
        ' The comparison ignores case, as Windows file paths do.
        Return fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase)
    End Function
    '-----------------------------------------------------------

End Class
