/*
 * Drives the main window end to end. Each test gets its own copied data folder; Open writes a
 * config.ini pointing at it and shows a new Form1, and C fetches controls by name. Clicks, cell
 * edits and menu commands then change the form, and assertions read grid text, the window title,
 * the message texts held in Said and the files on disk. Dispose releases the form after each test.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SID_STAR;
using Xunit;
using Point = SID_STAR.Point;

/// <summary>
/// What the SID/STAR window does, through Form1 and its own handlers, on a copy of the FS2004 stand-in.
/// </summary>
public class Form1Tests : IDisposable
{
    /// <summary>
    /// xUnit builds a fresh instance for each test, so no test sees data files changed by another.
    /// </summary>
    readonly string fs = Ui.CopyOfFs2004();
    Form1 form;

    /// <summary>
    /// xUnit calls this after each test; the null check covers a test that fails before form is
    /// assigned.
    /// </summary>
    public void Dispose()
    {
        if (form != null)
            form.Dispose();
    }

    /// <summary>
    /// The file for airports whose code starts with EP, which is where EPWA is stored.
    /// </summary>
    string DataFile { get { return fs + "/PTT_KLN90B/Sid_Star/KLN_sid_star_EP.dat"; } }

    void Open()
    {
        // Form1 reads config.ini from the working directory when it is built. The first line is
        // the data folder with a trailing backslash, and the second holds ten layout numbers. The
        // start test shows that the first two become the main window's location (20,30) and the
        // seventh and eighth the points list size (320×330).
        File.WriteAllText("config.ini", "path=" + fs + "\\PTT_KLN90B\\Sid_Star\\\r\n20,30,300,310,500,40,320,330,600,50\r\n");
        form = new Form1();
        form.Show();
    }

    T C<T>(string name) { return Ui.Get<T>(form, name); }

    void Click(string button) { C<Button>(button).PerformClick(); }

    /// <summary>
    /// Typing a code loads nothing by itself; the load button does, and so does Enter in the field,
    /// as a later test shows.
    /// </summary>
    void Load(string icao)
    {
        C<TextBox>("icaoTextField").Text = icao;
        Click("loadButton");
    }

    /// <summary>
    /// FormattedValue gives the text as displayed, so coordinates come back in the grid's current
    /// notation, such as 52° 45' 00" 00 or 52.120000.
    /// </summary>
    string[] Column(string grid, int column)
    {
        return C<DataGridView>(grid).Rows.Cast<DataGridViewRow>().Select(r => (string)r.Cells[column].FormattedValue).ToArray();
    }

    [Fact]
    public void Start_restores_the_folder_and_the_layout()
    {
        Open();
        Assert.True(C<TextBox>("icaoTextField").Enabled);
        Assert.Equal(new System.Drawing.Point(20, 30), form.DesktopLocation);
        Assert.Equal(new Size(320, 330), C<PointsList>("pointsList").Size);
    }

    [Fact]
    public void Start_without_a_stored_folder_offers_the_dialog_and_disables_loading()
    {
        // Cancel is the answer to the folder prompt that Form1 raises while it is built. With no
        // folder chosen, the code field and both buttons are expected to stay disabled.
        Ui.Answer(() => form = new Form1(), DialogResult.Cancel);
        Assert.False(C<TextBox>("icaoTextField").Enabled);
        Assert.False(C<Button>("loadButton").Enabled);
        Assert.False(C<Button>("pointsListButton").Enabled);
    }

    [Fact]
    public void Browse_accepts_a_folder_holding_Sid_Star_and_refuses_another()
    {
        // Answering the prompt with the copied folder enables loading. The temp directory is
        // expected to be refused by Browse with the error acknowledged by OK, after which loading
        // is disabled again.
        Ui.Answer(() => form = new Form1(), fs);
        Assert.True(C<Button>("loadButton").Enabled);
        var said = Ui.Answer(() => C<ToolStripMenuItem>("broToolStripMenuItem").PerformClick(), Path.GetTempPath(), DialogResult.OK);
        Assert.Equal(new[] { "ERROR: Incorrect folder selected or PTT_KLN90B not installed" }, said);
        Assert.False(C<Button>("loadButton").Enabled);
    }

    [Fact]
    public void Load_lists_the_procedures_and_an_unknown_code_is_not_found()
    {
        Open();
        Load("EPWA");
        // STARs are listed by default after loading: EPWA's only STAR, AGAV2W, with runway 33.
        Assert.Equal(new[] { "AGAV2W" }, Column("dataGrid", 0));
        Assert.Equal(new[] { "33" }, Column("dataGrid", 1));
        C<TextBox>("icaoTextField").Text = "EPKK";
        // Enter ('\r') in the code field loads as the button does. EPKK is not in the EP file, so
        // an error is shown and the procedure grid is emptied rather than left holding EPWA's
        // rows.
        var said = Ui.Answer(() => Ui.Call(C<TextBox>("icaoTextField"), "OnKeyPress", new KeyPressEventArgs('\r')), DialogResult.OK);
        Assert.Equal(new[] { "ERROR: Airport not found" }, said);
        Assert.Empty(Column("dataGrid", 0));
    }

    [Fact]
    public void A_selected_procedure_shows_its_points_in_either_notation()
    {
        Open();
        Load("EPWA");
        // The first procedure's points appear at once, in degrees-minutes-seconds by default, so
        // 52.75 shows as 52° 45' 00" 00 and 21.5 as 21° 30' 00" 00.
        Assert.Equal(new[] { "AGAVA", "WA411", "WA412" }, Column("pointsDataGrid", 0));
        Assert.Equal("52° 45' 00\" 00", Column("pointsDataGrid", 1)[0]);
        Assert.Equal("21° 30' 00\" 00", Column("pointsDataGrid", 2)[0]);
        C<RadioButton>("sidRadioButton").Checked = true;
        Assert.Equal(new[] { "LOLS1G", "SOXE2K" }, Column("dataGrid", 0));
        // Making row 1 current switches the points grid to SOXE2K, and decimal notation shows six
        // places, so 52.12 becomes 52.120000.
        Select("dataGrid", 1);
        C<RadioButton>("decRadioButton").Checked = true;
        Assert.Equal(new[] { "WA150", "SOXER" }, Column("pointsDataGrid", 0));
        Assert.Equal(new[] { "52.120000", "51.800000" }, Column("pointsDataGrid", 1));
    }

    /// <summary>
    /// Setting CurrentCell moves the current row, which in these tests decides which points are
    /// shown and where the New buttons insert.
    /// </summary>
    void Select(string grid, int row, int column = 0)
    {
        C<DataGridView>(grid).CurrentCell = C<DataGridView>(grid).Rows[row].Cells[column];
    }

    /// <summary>
    /// Types text into a cell. .NET's grid raises CellParsing on each commit and takes the value
    /// that a handler parsed; Mono's never raises it, so this does it as .NET does.
    /// </summary>
    void Edit(string grid, int row, int column, string text)
    {
        DataGridView g = C<DataGridView>(grid);
        Select(grid, row, column);
        // The arguments carry the cell's value type and inherited style, as the grid supplies them
        // on a commit.
        var parsing = new DataGridViewCellParsingEventArgs(row, column, text, g.CurrentCell.ValueType, g.CurrentCell.InheritedStyle);
        Ui.Call(g, "OnCellParsing", parsing);
        // ParsingApplied is true only when a Form1 handler took the value itself; the parsed value
        // is then written straight into the cell and no edit session starts.
        if (parsing.ParsingApplied)
        {
            g.CurrentCell.Value = parsing.Value;
            return;
        }
        // Otherwise the text goes through a real edit session, so the grid's own conversion and
        // any end-of-edit handling in Form1 run.
        g.BeginEdit(true);
        g.EditingControl.Text = text;
        g.EndEdit();
    }

    /// <summary>
    /// Said receives what Ui.Answer returns, which the tests compare with the expected message
    /// texts.
    /// </summary>
    void Menu(string item, params object[] answers) { Said = Ui.Answer(() => C<ToolStripMenuItem>(item).PerformClick(), answers); }

    System.Collections.Generic.List<string> Said;

    [Fact]
    public void Procedures_are_added_moved_deleted_and_edited()
    {
        Open();
        Load("EPWA");
        C<RadioButton>("sidRadioButton").Checked = true;
        // Row 0 is LOLS1G. Changing its runway to 11 marks the airport modified, which shows as
        // the leading "* " in the title.
        Edit("dataGrid", 0, 1, "11");
        Assert.Equal("* SID/STAR", form.Text);
        // New inserts below the current row, row 0 after the switch to SIDs, so NEW lands at index
        // 1.
        Click("procNewButton");
        Assert.Equal(new[] { "LOLS1G", "NEW", "SOXE2K" }, Column("dataGrid", 0));
        // Down moves NEW from 1 to 2, then two Ups take it 2→1→0. The current row follows the
        // moved item, which is why each later click still acts on NEW.
        Click("procDownButton");
        Assert.Equal(new[] { "LOLS1G", "SOXE2K", "NEW" }, Column("dataGrid", 0));
        Click("procUpButton");
        Click("procUpButton");
        Assert.Equal(new[] { "NEW", "LOLS1G", "SOXE2K" }, Column("dataGrid", 0));
        Select("dataGrid", 2);
        // Row 2 is now SOXE2K, and Delete removes it.
        Click("procDelButton");
        Assert.Equal(new[] { "NEW", "LOLS1G" }, Column("dataGrid", 0));
        Edit("dataGrid", 0, 0, "ABC1D");
        Assert.Equal(new[] { "ABC1D", "LOLS1G" }, Column("dataGrid", 0));
        // A new procedure starts with runway 0, while LOLS1G keeps the 11 typed earlier.
        Assert.Equal(new[] { "0", "11" }, Column("dataGrid", 1));
    }

    [Fact]
    public void Points_are_added_moved_deleted_and_edited_in_either_notation()
    {
        Open();
        Load("EPWA");
        Select("pointsDataGrid", 0);
        // With row 0 current, FIX is inserted at index 1.
        Click("ptNewButton");
        Assert.Equal(new[] { "AGAVA", "FIX", "WA411", "WA412" }, Column("pointsDataGrid", 0));
        // FIX goes 1→2→3 and back to 2 as the current row follows it; deleting AGAVA then leaves
        // WA411, FIX, WA412.
        Click("ptDownButton");
        Click("ptDownButton");
        Click("ptUpButton");
        Select("pointsDataGrid", 0);
        Click("ptDelButton");
        Assert.Equal(new[] { "WA411", "FIX", "WA412" }, Column("pointsDataGrid", 0));
        Edit("pointsDataGrid", 1, 0, "WA413");
        // The fields are degrees, minutes, seconds and the digits after the seconds' decimal
        // point, so 5 means 0.5 s and is displayed as 50. The stored value is -(52 + 30/60 +
        // 15.5/3600), which the assertion below expects as exactly -52.504306.
        Edit("pointsDataGrid", 1, 1, "-52 30 15 5");
        Assert.Equal("-52° 30' 15\" 50", Column("pointsDataGrid", 1)[1]);
        C<RadioButton>("decRadioButton").Checked = true;
        // Once decimal notation is on, a plain number is accepted for the longitude.
        Edit("pointsDataGrid", 1, 2, "21.25");
        Point point = ((BindingList<Point>)C<DataGridView>("pointsDataGrid").DataSource)[1];
        Assert.Equal("WA413", point.Name);
        Assert.Equal(-52.504306, point.Lat);
        Assert.Equal(21.25, point.Lon);
        Assert.Equal("* SID/STAR", form.Text);
        // Text that cannot be read brings up the format error, acknowledged with OK, and leaves
        // the stored 21.25 unchanged.
        Said = Ui.Answer(() => Edit("pointsDataGrid", 1, 2, "east"), DialogResult.OK);
        Assert.Equal(new[] { "ERROR: Wrong data format" }, Said);
        Assert.Equal(21.25, point.Lon);
    }

    [Fact]
    public void Save_writes_the_change_and_the_prompt_saves_or_cancels()
    {
        Open();
        Load("EPWA");
        Click("ptNewButton");
        // Saving clears the modified marker and writes the new point with zero coordinates in
        // six-decimal form.
        Click("saveButton");
        Assert.Equal("SID/STAR", form.Text);
        Assert.Contains("Name=[FIX] Lat=[0.000000] Lon=[0.000000]", File.ReadAllText(DataFile));
        Click("ptNewButton");
        C<TextBox>("icaoTextField").Text = "EPKK";
        // Changing the code with unsaved edits asks first. Cancel stops the load, puts EPWA back
        // in the field and keeps the marker.
        Said = Ui.Answer(() => Click("loadButton"), DialogResult.Cancel);
        Assert.Equal("EPWA", C<TextBox>("icaoTextField").Text);
        Assert.Equal("* SID/STAR", form.Text);
        C<TextBox>("icaoTextField").Text = "EPKK";
        // This time Yes saves before the load is tried, then OK acknowledges EPKK's not-found
        // error. The file now holds two FIX points, one from each save.
        Said = Ui.Answer(() => Click("loadButton"), DialogResult.Yes, DialogResult.OK);
        Assert.Equal(new[] { "Save?: Do you wish to save changes?", "ERROR: Airport not found" }, Said);
        Assert.Equal(2, File.ReadAllText(DataFile).Split(new[] { "Name=[FIX]" }, StringSplitOptions.None).Length - 1);
    }

    static Action<Form> Code(string icao)
    {
        // Fills the create dialog as a user would and closes it with OK, so Form1 reads the typed
        // code once the dialog returns.
        return dialog => { ((CreateDialog)dialog).icao.Text = icao; dialog.DialogResult = DialogResult.OK; };
    }

    [Fact]
    public void Create_refuses_short_codes_loads_existing_ones_and_saves_new_ones()
    {
        Open();
        // A two-letter code is refused and the message acknowledged with OK. An existing
        // four-letter code brings a warning and loads that airport instead.
        Menu("createNewAirportToolStripMenuItem", Code("EP"), DialogResult.OK);
        Assert.Equal(new[] { "ERRROR: Incorrect name" }, Said);
        Menu("createNewAirportToolStripMenuItem", Code("EPWA"), DialogResult.OK);
        Assert.Equal(new[] { "Warning: Airport already exists" }, Said);
        Assert.Equal(new[] { "AGAV2W" }, Column("dataGrid", 0));
        // A new code needs no answer. It writes an LK file with empty SID and STAR sections, puts
        // LKPR in the field and enables adding procedures.
        Menu("createNewAirportToolStripMenuItem", Code("LKPR"));
        Assert.Equal("[LKPR_SIDS]\r\nCount=0\r\n[LKPR_STARS]\r\nCount=0\r\n", File.ReadAllText(fs + "/PTT_KLN90B/Sid_Star/KLN_sid_star_LK.dat"));
        Assert.Equal("LKPR", C<TextBox>("icaoTextField").Text);
        Assert.True(C<Button>("procNewButton").Enabled);
    }

    [Fact]
    public void Delete_removes_the_airport_from_its_file()
    {
        Open();
        Load("EPWA");
        // Two OK answers are supplied, and the last message shown is expected to read ": Deleted".
        Menu("deleteAirportToolStripMenuItem", DialogResult.OK, DialogResult.OK);
        Assert.Equal(": Deleted", Said.Last());
        Assert.DoesNotContain("EPWA", File.ReadAllText(DataFile));
        Assert.Equal("", C<TextBox>("icaoTextField").Text);
    }

    /// <summary>
    /// Builds a one-SID airport whose only point is IMPRT at 52.5, 21.5, exports it to
    /// &lt;icao&gt;.apt in the copied folder and returns that path for the import menu.
    /// </summary>
    string Apt(string icao, string id, string rnw)
    {
        Airport airport = new Airport(icao);
        airport.SIDs.Add(new Procedure(id, rnw));
        airport.SIDs[0].addPoint("IMPRT", "52.5", "21.5");
        string file = fs + "/" + icao + ".apt";
        FileManager.export(file, airport);
        return file;
    }

    /// <summary>
    /// Reads the airport back from disk rather than from the form, as "Id Rnw firstPoint" for the
    /// SIDs and then the STARs. Every procedure must have a point, since Points[0] is read.
    /// </summary>
    string[] Saved(string icao)
    {
        Airport airport;
        FileManager.load(icao, fs + "\\PTT_KLN90B\\Sid_Star\\", out airport);
        return airport.SIDs.Concat(airport.STARs).Select(p => p.Id + " " + p.Rnw + " " + p.Points[0].Name).ToArray();
    }

    [Fact]
    public void Import_adds_a_new_airport_and_refuses_an_unreadable_file()
    {
        Open();
        // EPKK is new, so it is added without a question. EPWA keeps its three procedures and EPKK
        // becomes the loaded airport.
        Menu("importProceduresToolStripMenuItem", Apt("EPKK", "KK1A", "25"));
        Assert.Equal(new[] { "KK1A 25 IMPRT" }, Saved("EPKK"));
        Assert.Equal(3, Saved("EPWA").Length);
        Assert.Equal("EPKK", C<TextBox>("icaoTextField").Text);
        // FileShare.None holds the file open exclusively while the menu runs, so opening it for
        // import fails and the unable-to-import error is shown.
        using (File.Open(Apt("EPKR", "KR1A", "25"), FileMode.Open, FileAccess.Read, FileShare.None))
            Menu("importProceduresToolStripMenuItem", fs + "/EPKR.apt", DialogResult.OK);
        Assert.Equal(new[] { "ERROR: Unable to import" }, Said);
    }

    [Fact]
    public void Import_into_an_existing_airport_adds_cleans_or_cancels()
    {
        Open();
        Load("EPWA");
        // Cancel on the already-exists question leaves the airport alone; the save that follows
        // shows that only the FIX change reached the file.
        Menu("importProceduresToolStripMenuItem", Apt("EPWA", "LOLS1G", "29"), DialogResult.Cancel);
        Click("ptNewButton");
        Click("saveButton");
        Assert.Equal(new[] { "LOLS1G 29 WA290", "SOXE2K 15 WA150", "AGAV2W 33 AGAVA" }, Saved("EPWA"));
        Assert.Contains("Name=[FIX]", File.ReadAllText(DataFile));
        // Yes (ADD) replaces the procedure with the same Id and places the imported one after the
        // remaining SIDs, so LOLS1G moves behind SOXE2K and now starts at IMPRT.
        Menu("importProceduresToolStripMenuItem", Apt("EPWA", "LOLS1G", "29"), DialogResult.Yes);
        Assert.Equal(new[] { "SOXE2K 15 WA150", "LOLS1G 29 IMPRT", "AGAV2W 33 AGAVA" }, Saved("EPWA"));
        // Ignore (CLEAN) drops every existing procedure, STARs included, and keeps only the
        // import; the form then lists the new SIDs.
        Menu("importProceduresToolStripMenuItem", Apt("EPWA", "NEW1A", "11"), DialogResult.Ignore);
        Assert.Equal(new[] { "NEW1A 11 IMPRT" }, Saved("EPWA"));
        C<RadioButton>("sidRadioButton").Checked = true;
        Assert.Equal(new[] { "NEW1A" }, Column("dataGrid", 0));
    }

    [Fact]
    public void Export_writes_the_loaded_airport()
    {
        Open();
        Load("EPWA");
        // The path answers the file prompt, and OK acknowledges the success message.
        Menu("exportPorceduresToolStripMenuItem", fs + "/EPWA.apt", DialogResult.OK);
        Assert.Equal(new[] { "OK: Procedures exported" }, Said);
        // The export is expected to match the EP data file exactly, so an exported airport shares
        // the saved layout.
        Assert.Equal(File.ReadAllText(DataFile), File.ReadAllText(fs + "/EPWA.apt"));
    }

    [Fact]
    public void The_map_shows_and_draws_the_selected_procedure()
    {
        Open();
        Load("EPWA");
        MapWindow map = C<MapWindow>("mapWindow");
        // The map button toggles the window. While shown, the map draws the very list bound to the
        // points grid, so edits there appear on the next paint.
        Click("mapButton");
        Assert.True(map.Visible);
        Assert.Same(C<DataGridView>("pointsDataGrid").DataSource, map.Procedure);
        // Waypoint dots are filled red, so a red pixel in the rendering shows the points were
        // painted.
        var drawn = new Bitmap(map.Width, map.Height);
        map.DrawToBitmap(drawn, new Rectangle(0, 0, map.Width, map.Height));
        Assert.Contains(Color.Red.ToArgb(), Enumerable.Range(0, drawn.Width * drawn.Height).Select(i => drawn.GetPixel(i % drawn.Width, i / drawn.Width).ToArgb()));
        Click("mapButton");
        Assert.False(map.Visible);
        // The menu item shows the hidden window again.
        C<ToolStripMenuItem>("mapToolStripMenuItem").PerformClick();
        Assert.True(map.Visible);
    }

    [Fact]
    public void The_points_list_inserts_the_chosen_waypoint_below_the_current_point()
    {
        Open();
        Load("EPWA");
        Click("pointsListButton");
        PointsList list = C<PointsList>("pointsList");
        Assert.True(list.Visible);
        // The waypoint names come from PTT_WPT.DAT in the copied folder, in file order.
        Assert.Equal(new[] { "ABLAN", "5220N", "OLDPT" }, list.Points.Select(p => p.Name));
        // The prefix OL first matches OLDPT at index 2, which becomes the current row.
        list.SelectionTextBox.Text = "OL";
        Assert.Equal(2, list.ListView.CurrentRow.Index);
        Select("pointsDataGrid", 0);
        // Enter in the search box inserts the current list row, OLDPT, below point 0 and makes it
        // the current point. That is why ABLAN, added next by double-click, lands after OLDPT.
        Ui.Call(list.SelectionTextBox, "OnKeyPress", new KeyPressEventArgs('\r'));
        list.ListView.CurrentCell = list.ListView.Rows[0].Cells[0];
        Ui.Call(list.ListView, "OnCellDoubleClick", new DataGridViewCellEventArgs(0, 0));
        // With no current row, Enter inserts nothing, as the final list shows.
        list.ListView.CurrentCell = null;
        Ui.Call(list.SelectionTextBox, "OnKeyPress", new KeyPressEventArgs('\r'));
        Assert.Equal(new[] { "AGAVA", "OLDPT", "ABLAN", "WA411", "WA412" }, Column("pointsDataGrid", 0));
        // OLDPT's latitude, 53.25, is displayed as 53° 15' 00" 00.
        Assert.Equal("53° 15' 00\" 00", Column("pointsDataGrid", 1)[1]);
        Assert.Equal("* SID/STAR", form.Text);
        // The button toggles the list as it does the map, and the database menu item shows it
        // again.
        Click("pointsListButton");
        Assert.False(list.Visible);
        C<ToolStripMenuItem>("databaseToolStripMenuItem").PerformClick();
        Assert.True(list.Visible);
    }

    [Fact]
    public void About_shows_the_name_and_version()
    {
        Open();
        Form about = null;
        Menu("aboutToolStripMenuItem", (Action<Form>)(f => { about = f; f.DialogResult = DialogResult.OK; }));
        Assert.IsType<AboutBox>(about);
        // The label joins product name and version with a newline, so one control's Text equals
        // the whole string.
        Assert.Contains("SID/STAR\nVersion 1.0", about.Controls.Cast<Control>().Select(c => c.Text));
    }

    [Fact]
    public void Close_offers_to_save_then_writes_config_ini()
    {
        Open();
        Load("EPWA");
        Click("ptNewButton");
        File.Delete("config.ini");
        // Cancel on the save question keeps the window open and leaves config.ini unwritten, so
        // the layout is stored only when closing goes ahead.
        Said = Ui.Answer(() => form.Close(), DialogResult.Cancel);
        Assert.True(form.Visible);
        Assert.False(File.Exists("config.ini"));
        // No discards the unsaved FIX and closes. config.ini is then rewritten with the folder and
        // the layout line, where each of the last four numbers follows ", " with a space.
        Said = Ui.Answer(() => form.Close(), DialogResult.No);
        Assert.Equal(new[] { "Save?: Do you wish to save changes?" }, Said);
        Assert.Equal(new[] { "path=" + fs + "\\PTT_KLN90B\\Sid_Star\\", "20,30,300,310,500,40, 320, 330, 600, 50" }, File.ReadAllLines("config.ini"));
        Assert.DoesNotContain("FIX", File.ReadAllText(DataFile));
    }
}
