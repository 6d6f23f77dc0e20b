Imports WindowsApplication2

''' <summary>
''' What the waypoint update does, through Form1 and its own handlers, on a copy of the FS2004 stand-in.
''' </summary>
Public Class Form1Tests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance works in its own fresh temporary copy of the stubs folder, so the tests
    ''' that delete or append to its files cannot disturb one another.
    ''' </summary>
    Private ReadOnly fs As String = CopyOfFs2004()
    ''' <summary>
    ''' The output folder sits inside that copy and its full path is kept, so every file an update
    ''' writes stays in the temporary tree.
    ''' </summary>
    Private ReadOnly destination As String = Directory.CreateDirectory(Path.Combine(fs, "out")).FullName
    ''' <summary>
    ''' Held in a field so Dispose can release whichever form a test opened; it stays Nothing in a
    ''' test that never opens one.
    ''' </summary>
    Private form As Form1

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then form.Dispose()
    End Sub

    ''' <summary>
    ''' Where an update is expected to write; tests read it back line by line, or check that it is
    ''' absent.
    ''' </summary>
    Private ReadOnly Property Written As String
        Get
            Return Path.Combine(destination, "PTT_WPT.DAT")
        End Get
    End Property

    ''' <summary>
    ''' Opens Form1 on the data folder and the destination, as the menu and the field leave them.
    ''' </summary>
    Private Sub Open(ByVal dataFolder As String, ByVal target As String)
        ' The form is shown first and only then given the folder and destination, so both values
        ' are set on a live form, as the menu handler and typing would set them.
        form = New Form1()
        form.Show()
        form.KLNPath = dataFolder
        form.TextBox2.Text = target
    End Sub

    Private Function Update() As List(Of String)
        ' Button2 runs the update, and the single OK answers its message box; Answer asserts that
        ' the OK was used, so at least one dialog must appear.
        Return Answer(Sub() form.Button2.PerformClick(), DialogResult.OK)
    End Function

    <Fact>
    Public Sub The_application_framework_opens_Form1_and_a_restart_keeps_folder_and_destination()
        Dim main As Form1 = WindowsApplication2.My.MyProject.Forms.Form1
        Dim formatOne As Boolean
        ' The work runs inside the message loop that Run starts: it records the default format,
        ' picks the folder through the menu, types the destination, and closes the form, which
        ' lets Run return.
        AddHandler main.Shown, Sub()
                                   formatOne = main.RadioButton1.Checked
                                   Answer(Sub() main.BrowseForFSRootFolderToolStripMenuItem.PerformClick(), fs, DialogResult.OK)
                                   main.TextBox2.Text = destination
                                   main.Close()
                               End Sub
        WindowsApplication2.My.MyProject.Application.Run(New String() {})
        Assert.True(formatOne)
        ' Reload re-reads the saved settings, so the assertions that follow prove the values were
        ' persisted rather than only held in memory.
        WindowsApplication2.My.MySettings.Default.Reload()
        form = New Form1()
        ' The stored path is the chosen root with "\PTT_KLN90B" appended, for example root C:\T\ab
        ' gives C:\T\ab\PTT_KLN90B.
        Assert.Equal(fs & "\PTT_KLN90B", form.KLNPath)
        Assert.Equal(destination, form.TextBox2.Text)
    End Sub

    <Fact>
    Public Sub The_menu_stores_the_chosen_folder_at_once()
        Open(Nothing, "")
        Dim said = Answer(Sub() form.BrowseForFSRootFolderToolStripMenuItem.PerformClick(), fs, DialogResult.OK)
        Assert.Equal({"FS2004 Path: Path stored" & vbCr & fs & "\PTT_KLN90B"}, said)
        WindowsApplication2.My.MySettings.Default.Reload()
        Assert.Equal(fs & "\PTT_KLN90B", WindowsApplication2.My.MySettings.Default.fsroot)
        ' With no answers the folder dialog is cancelled: no message box appears and the stored
        ' folder stays as it was.
        Assert.Empty(Answer(Sub() form.BrowseForFSRootFolderToolStripMenuItem.PerformClick()))
        WindowsApplication2.My.MySettings.Default.Reload()
        Assert.Equal(fs & "\PTT_KLN90B", WindowsApplication2.My.MySettings.Default.fsroot)
    End Sub

    <Fact>
    Public Sub The_destination_comes_from_the_folder_dialog_or_from_typing()
        Open(Nothing, "")
        ' The string answer becomes the dialog's SelectedPath and is confirmed with OK.
        Answer(Sub() form.Button3.PerformClick(), destination)
        Assert.Equal(destination, form.TextBox2.Text)
        Assert.Equal(destination, form.DestinationPath)
        ' Typing alone updates DestinationPath and the target setting, with no dialog involved.
        form.TextBox2.Text = fs
        Assert.Equal(fs, form.DestinationPath)
        Assert.Equal(fs, WindowsApplication2.My.MySettings.Default.target)
        ' A cancelled dialog leaves the typed destination in place.
        Answer(Sub() form.Button3.PerformClick())
        Assert.Equal(fs, form.TextBox2.Text)
    End Sub

    <Fact>
    Public Sub Update_with_Format_1_merges_ISEC_with_the_old_and_supplementary_waypoints()
        Open(fs & "\PTT_KLN90B", destination)
        ' The last line counts the records written, as eight digits: three records give 00000003.
        Assert.Equal({"Done: Update Complete"}, Update())
        Assert.Equal({"Lon=[020.9000] Lat=[052.1000] ICAO_ID=[ABLAN] REGION_ID=[EP] TYPE=[1] SUB_TYPE=[RNAV]",
                      "Lon=[019.4000] Lat=[053.2000] ICAO_ID=[DEXOL] REGION_ID=[EP] TYPE=[3]",
                      "Lon=[017.1000] Lat=[050.7000] ICAO_ID=[NEWPT] REGION_ID=[0] TYPE=[2] SUB_TYPE=[MRK]",
                      "00000003"}, IO.File.ReadAllLines(Written))
        ' With CheckBox1 set, the 5220N record is inserted second and the count rises to 00000004.
        form.CheckBox1.Checked = True
        Update()
        Assert.Equal({"Lon=[020.9000] Lat=[052.1000] ICAO_ID=[ABLAN] REGION_ID=[EP] TYPE=[1] SUB_TYPE=[RNAV]",
                      "Lon=[020.0000] Lat=[052.3300] ICAO_ID=[5220N] REGION_ID=[EP] TYPE=[1] SUB_TYPE=[RNAV]",
                      "Lon=[019.4000] Lat=[053.2000] ICAO_ID=[DEXOL] REGION_ID=[EP] TYPE=[3]",
                      "Lon=[017.1000] Lat=[050.7000] ICAO_ID=[NEWPT] REGION_ID=[0] TYPE=[2] SUB_TYPE=[MRK]",
                      "00000004"}, IO.File.ReadAllLines(Written))
    End Sub

    <Fact>
    Public Sub Update_with_Format_2_reads_the_fixed_columns_of_wpNavFIX()
        Open(fs & "\PTT_KLN90B", destination)
        form.RadioButton2.Checked = True
        ' A trailing blank line is added, yet the same three records come out, so an empty line
        ' yields no record; Format 2 prints six decimals where Format 1 prints four.
        IO.File.AppendAllText(Path.Combine(fs, "PTT_KLN90B", "wpNavFIX.txt"), vbCrLf)
        Update()
        Assert.Equal({"Lon=[020.900000] Lat=[052.100000] ICAO_ID=[ABLAN] REGION_ID=[EP] TYPE=[1] SUB_TYPE=[RNAV]",
                      "Lon=[019.400000] Lat=[053.200000] ICAO_ID=[DEXOL] REGION_ID=[EP] TYPE=[3]",
                      "Lon=[017.100000] Lat=[050.700000] ICAO_ID=[NEWPT] REGION_ID=[0] TYPE=[2] SUB_TYPE=[MRK]",
                      "00000003"}, IO.File.ReadAllLines(Written))
    End Sub

    <Fact>
    Public Sub Empty_fields_and_missing_files_are_reported_and_nothing_is_written()
        ' The destination is left empty, so the first update stops at the field check.
        Open(fs & "\PTT_KLN90B", "")
        Assert.Equal({"Fill all the Fields!: Select FS9 root Folder and Destination Folder"}, Update())
        form.TextBox2.Text = destination
        IO.File.Delete(Path.Combine(fs, "PTT_KLN90B", "PTT_SUP.DAT"))
        Assert.Equal({"File missing: Browse for FS9 root folder PTT_SUP.DAT file not found!!"}, Update())
        IO.File.Delete(Path.Combine(fs, "PTT_KLN90B", "PTT_WPT.DAT"))
        ' The double space is part of the program's own message and must match exactly.
        Assert.Equal({"File missing:  Browse for FS9 root folder PTT_WPT.DAT file not found!!"}, Update())
        form.KLNPath = fs & "\missing"
        Assert.Equal({"File missing: The new AIRAC waypoints file not found!!" & vbCr & "Use the menu option to select FS Root Directory"}, Update())
        ' None of the four failed updates created the output file.
        Assert.False(IO.File.Exists(Written))
    End Sub
End Class
