/*
 * Loads waypoints from a data file into a list bound to a read-only, single-selection grid, and
 * moves the current row to follow a typed prefix. Setting Path parses the file and rebinds the
 * grid, and the text box handler searches whatever list is bound at that moment. A user's request
 * to close becomes a hide, so the window and its loaded list survive between uses.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace SID_STAR
{
    /// <summary>
    /// Lists the waypoints of PTT_WPT.DAT in the data folder. Form1 inserts the current row into
    /// the procedure on a double-click or Enter; typing a name's beginning makes it the current row.
    /// Form1 owns the only instance, so closing the window only hides it.
    /// </summary>
    public class PointsList : Form
    {
        private System.Windows.Forms.TextBox selectionTextBox;
        private System.Windows.Forms.DataGridView listView;
        private System.Windows.Forms.DataGridViewTextBoxColumn PointName;
        private System.Windows.Forms.DataGridViewTextBoxColumn Lat;
        private System.Windows.Forms.DataGridViewTextBoxColumn Lon;
        /// <summary>
        /// Starts empty so the grid has a source before Path is first set.
        /// </summary>
        private BindingList<Point> points = new BindingList<Point>();
        private string path;

        public DataGridView ListView { get { return listView; } }
        public TextBox SelectionTextBox { get { return selectionTextBox; } }
        public BindingList<Point> Points { get { return points; } }

        /// <summary>
        /// The PTT_KLN90B folder, ending in a backslash; setting it loads the folder's PTT_WPT.DAT,
        /// whose lines start with Lon=[..] Lat=[..] ICAO_ID=[..]. Other lines are skipped.
        /// </summary>
        public string Path
        {
            get { return path; }
            set
            {
                path = value;
                // Group 1 is the longitude, group 2 the latitude and group 3 the name; the numbers
                // may hold only digits, dots and minus signs. For example, Lon=[21.5] Lat=[52.75]
                // ICAO_ID=[XYZ] gives Point("XYZ", 52.75, 21.5).
                Regex pointMatcher = new Regex("^Lon=\\[([-\\d\\.]+)\\]\\sLat=\\[([-\\d\\.]+)\\]\\sICAO_ID=\\[(.+?)\\]");
                // The points are built in a new list and swapped in only after the whole file is
                // read. If ReadAllLines or Double.Parse throws, the grid keeps the old list,
                // though path already holds the new value.
                BindingList<Point> loaded = new BindingList<Point>();
                foreach (string line in File.ReadAllLines(path + "PTT_WPT.DAT"))
                {
                    Match match = pointMatcher.Match(line);
                    if (match.Success)
                    {
                        // The groups are passed as 3, 2, 1 because Point takes the latitude before
                        // the longitude. The invariant culture makes '.' the decimal mark whatever
                        // the machine's locale.
                        loaded.Add(new Point(match.Groups[3].Value, Double.Parse(match.Groups[2].Value, CultureInfo.InvariantCulture),
                            Double.Parse(match.Groups[1].Value, CultureInfo.InvariantCulture)));
                    }
                }
                points = loaded;
                // Rebinding is needed because points now refers to a different list from the one
                // the grid was showing.
                listView.DataSource = points;
            }
        }

        public PointsList()
        {
            InitializeComponent();
            listView.DataSource = points;
        }

        private void InitializeComponent()
        {
            this.selectionTextBox = new System.Windows.Forms.TextBox();
            this.listView = new System.Windows.Forms.DataGridView();
            this.PointName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Lat = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Lon = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.listView)).BeginInit();
            this.SuspendLayout();
            // 
            // selectionTextBox
            // 
            this.selectionTextBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.selectionTextBox.Dock = System.Windows.Forms.DockStyle.Top;
            this.selectionTextBox.Name = "selectionTextBox";
            this.selectionTextBox.TabIndex = 0;
            this.selectionTextBox.TextChanged += new System.EventHandler(this.selectionTextBox_TextChanged);
            // 
            // listView
            // 
            this.listView.AllowUserToAddRows = false;
            this.listView.AllowUserToDeleteRows = false;
            this.listView.AutoGenerateColumns = false;
            this.listView.BackgroundColor = System.Drawing.Color.White;
            this.listView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.PointName,
            this.Lat,
            this.Lon});
            this.listView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listView.MultiSelect = false;
            this.listView.Name = "listView";
            this.listView.ReadOnly = true;
            this.listView.RowHeadersVisible = false;
            this.listView.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.listView.TabIndex = 1;
            // 
            // PointName
            // 
            this.PointName.DataPropertyName = "Name";
            this.PointName.HeaderText = "Name";
            this.PointName.Name = "PointName";
            // 
            // Lat
            // 
            this.Lat.DataPropertyName = "Lat";
            this.Lat.DefaultCellStyle.Format = "F6";
            this.Lat.HeaderText = "Lat";
            this.Lat.Name = "Lat";
            // 
            // Lon
            // 
            this.Lon.DataPropertyName = "Lon";
            this.Lon.DefaultCellStyle.Format = "F6";
            this.Lon.HeaderText = "Lon";
            this.Lon.Name = "Lon";
            // 
            // PointsList
            // 
            this.ClientSize = new System.Drawing.Size(320, 400);
            this.Controls.Add(this.listView);
            this.Controls.Add(this.selectionTextBox);
            this.Name = "PointsList";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Points List";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.PointsList_FormClosing);
            ((System.ComponentModel.ISupportInitialize)(this.listView)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Makes the first point whose name starts with the typed text the current row.
        /// </summary>
        private void selectionTextBox_TextChanged(object sender, EventArgs e)
        {
            // A linear scan in file order, so the first match wins. An empty text matches row 0,
            // since every string starts with "", and when nothing matches the current row stays
            // where it was.
            for (int i = 0; i < points.Count; i++)
            {
                if (points[i].Name.StartsWith(selectionTextBox.Text, StringComparison.Ordinal))
                {
                    // Row i matches list item i because the grid is bound to points and the user
                    // cannot add rows.
                    listView.CurrentCell = listView.Rows[i].Cells[0];
                    return;
                }
            }
        }

        private void PointsList_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Only a close started by the user is cancelled, so closing for other reasons, such as
            // application exit, still closes the window.
            e.Cancel = e.CloseReason == CloseReason.UserClosing;
            if (e.Cancel)
                Hide();
        }
    }
}
