/*
 * Edits the SID and STAR procedures of one airport at a time, where each procedure is a list of
 * named points with latitude and longitude. The procedures are stored through FileManager in data
 * files named after the first two letters of the ICAO code. The window keeps the loaded file's
 * airport list, the current airport and a modified flag, and loading, creating, importing,
 * deleting and closing each call askForSave before replacing what is shown. Two grids are chained:
 * the SID/STAR choice binds the procedure grid to one list, and entering a procedure row binds its
 * points to both the point grid and the map window. Coordinates are held as decimal degrees and
 * shown either as decimals or as degrees, minutes, seconds and hundredths, converted by the cell
 * formatting and parsing handlers. The data folder and the window positions are kept in config.ini
 * between runs.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Globalization;
using System.Threading;
using System.IO;
using System.ComponentModel;
using System.Text;
using System.Text.RegularExpressions;

namespace SID_STAR
{
    public class Form1 : Form
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.TextBox icaoTextField;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button loadButton;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.DataGridView dataGrid;
        private System.Windows.Forms.DataGridView pointsDataGrid;
        private System.Windows.Forms.RadioButton decRadioButton;
        private System.Windows.Forms.RadioButton sexRadioButton;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.RadioButton starRadioButton;
        private System.Windows.Forms.RadioButton sidRadioButton;
        private System.Windows.Forms.Button procDelButton;
        private System.Windows.Forms.Button procDownButton;
        private System.Windows.Forms.Button procUpButton;
        private System.Windows.Forms.Button procNewButton;
        private System.Windows.Forms.Button ptDelButton;
        private System.Windows.Forms.Button ptDownButton;
        private System.Windows.Forms.Button ptUpButton;
        private System.Windows.Forms.Button ptNewButton;
        private System.Windows.Forms.Button saveButton;
        private System.Windows.Forms.Button mapButton;
        private System.Windows.Forms.DataGridViewTextBoxColumn PointName;
        private System.Windows.Forms.DataGridViewTextBoxColumn Lat;
        private System.Windows.Forms.DataGridViewTextBoxColumn Lon;
        private System.Windows.Forms.MenuStrip MainMenu;
        private System.Windows.Forms.ToolStripMenuItem airportToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem importProceduresToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem exportPorceduresToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem aboutToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem broToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem windowToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem createNewAirportToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem deleteAirportToolStripMenuItem;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripMenuItem mapToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem databaseToolStripMenuItem;
        private System.Windows.Forms.DataGridViewTextBoxColumn id;
        private System.Windows.Forms.DataGridViewTextBoxColumn Rnw;
        private System.Windows.Forms.Button pointsListButton;
        /// <summary>
        /// Set by every edit handler together with a leading "* " in the window title. It is
        /// cleared by saving or by answering No in askForSave, and askForSave prompts only while it
        /// is true.
        /// </summary>
        bool modified;
        /// <summary>
        /// Every airport read from the same data file as the current one, as returned by
        /// FileManager.load. Saving writes this whole list, so it must still contain currentAirport
        /// when a save runs.
        /// </summary>
        List<Airport> airports;
        /// <summary>
        /// Airport whose SIDs or STARs list the procedure grid is bound to. Null means nothing is
        /// loaded, and enableButtons then disables the editing controls.
        /// </summary>
        Airport currentAirport;
        MapWindow mapWindow;
        PointsList pointsList;
        /// <summary>
        /// Data folder ending in "Sid_Star\\", set only by the folder browser or read from
        /// config.ini. While it is null or empty, loading and the points list stay disabled.
        /// </summary>
        string path;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Lays out the controls and wires the handlers used below. The procedure grid binds to Id
        /// and Rnw and the point grid to Name, Lat and Lon, so column 0 is always the name or id
        /// column, which the point formatting and parsing handlers skip.
        /// </summary>
        private void InitializeComponent() {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle10 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle11 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle12 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle13 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle14 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle15 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Form1));
            this.icaoTextField = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.loadButton = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.saveButton = new System.Windows.Forms.Button();
            this.dataGrid = new System.Windows.Forms.DataGridView();
            this.id = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Rnw = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.pointsDataGrid = new System.Windows.Forms.DataGridView();
            this.PointName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Lat = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.Lon = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.decRadioButton = new System.Windows.Forms.RadioButton();
            this.sexRadioButton = new System.Windows.Forms.RadioButton();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.procDelButton = new System.Windows.Forms.Button();
            this.procDownButton = new System.Windows.Forms.Button();
            this.procUpButton = new System.Windows.Forms.Button();
            this.procNewButton = new System.Windows.Forms.Button();
            this.starRadioButton = new System.Windows.Forms.RadioButton();
            this.sidRadioButton = new System.Windows.Forms.RadioButton();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.ptDelButton = new System.Windows.Forms.Button();
            this.ptDownButton = new System.Windows.Forms.Button();
            this.ptUpButton = new System.Windows.Forms.Button();
            this.ptNewButton = new System.Windows.Forms.Button();
            this.mapButton = new System.Windows.Forms.Button();
            this.MainMenu = new System.Windows.Forms.MenuStrip();
            this.airportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.createNewAirportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.deleteAirportToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.importProceduresToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.exportPorceduresToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.broToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.windowToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mapToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.databaseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.aboutToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.pointsListButton = new System.Windows.Forms.Button();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGrid)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pointsDataGrid)).BeginInit();
            this.groupBox3.SuspendLayout();
            this.groupBox4.SuspendLayout();
            this.MainMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // icaoTextField
            // 
            this.icaoTextField.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper;
            this.icaoTextField.Location = new System.Drawing.Point(7, 32);
            this.icaoTextField.MaxLength = 4;
            this.icaoTextField.Name = "icaoTextField";
            this.icaoTextField.Size = new System.Drawing.Size(85, 20);
            this.icaoTextField.TabIndex = 0;
            this.icaoTextField.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.icaoTextField.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.icaoTextField_KeyPress);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(5, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(59, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "ICAO code";
            // 
            // loadButton
            // 
            this.loadButton.Location = new System.Drawing.Point(7, 58);
            this.loadButton.Name = "loadButton";
            this.loadButton.Size = new System.Drawing.Size(85, 21);
            this.loadButton.TabIndex = 2;
            this.loadButton.Text = "Load";
            this.loadButton.UseVisualStyleBackColor = true;
            this.loadButton.Click += new System.EventHandler(this.loadButton_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.loadButton);
            this.groupBox1.Controls.Add(this.saveButton);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Controls.Add(this.icaoTextField);
            this.groupBox1.Location = new System.Drawing.Point(12, 27);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(98, 119);
            this.groupBox1.TabIndex = 9;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Select airport";
            // 
            // saveButton
            // 
            this.saveButton.Enabled = false;
            this.saveButton.Location = new System.Drawing.Point(7, 85);
            this.saveButton.Name = "saveButton";
            this.saveButton.Size = new System.Drawing.Size(85, 21);
            this.saveButton.TabIndex = 17;
            this.saveButton.Text = "Save";
            this.saveButton.UseVisualStyleBackColor = true;
            this.saveButton.Click += new System.EventHandler(this.saveButton_Click);
            // 
            // dataGrid
            // 
            this.dataGrid.AllowUserToAddRows = false;
            this.dataGrid.AllowUserToDeleteRows = false;
            this.dataGrid.AllowUserToResizeColumns = false;
            this.dataGrid.AllowUserToResizeRows = false;
            this.dataGrid.BackgroundColor = System.Drawing.Color.White;
            this.dataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            dataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            dataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGrid.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle10;
            this.dataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dataGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.id,
            this.Rnw});
            dataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            dataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGrid.DefaultCellStyle = dataGridViewCellStyle11;
            this.dataGrid.Location = new System.Drawing.Point(6, 17);
            this.dataGrid.MultiSelect = false;
            this.dataGrid.Name = "dataGrid";
            dataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            dataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dataGrid.RowHeadersDefaultCellStyle = dataGridViewCellStyle12;
            this.dataGrid.RowHeadersVisible = false;
            this.dataGrid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.dataGrid.Size = new System.Drawing.Size(188, 218);
            this.dataGrid.TabIndex = 11;
            this.dataGrid.RowEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dataGrid_RowEnter);
            this.dataGrid.CellParsing += new System.Windows.Forms.DataGridViewCellParsingEventHandler(this.dataGrid_CellParsing);
            // 
            // id
            // 
            this.id.DataPropertyName = "Id";
            this.id.HeaderText = "id";
            this.id.Name = "id";
            this.id.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // Rnw
            // 
            this.Rnw.DataPropertyName = "Rnw";
            this.Rnw.HeaderText = "Rnw";
            this.Rnw.Name = "Rnw";
            this.Rnw.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.Rnw.Width = 70;
            // 
            // pointsDataGrid
            // 
            this.pointsDataGrid.AllowUserToAddRows = false;
            this.pointsDataGrid.AllowUserToDeleteRows = false;
            this.pointsDataGrid.AllowUserToResizeColumns = false;
            this.pointsDataGrid.AllowUserToResizeRows = false;
            this.pointsDataGrid.BackgroundColor = System.Drawing.Color.White;
            this.pointsDataGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
            dataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle13.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            dataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.pointsDataGrid.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle13;
            this.pointsDataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.pointsDataGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.PointName,
            this.Lat,
            this.Lon});
            dataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle14.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            dataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.pointsDataGrid.DefaultCellStyle = dataGridViewCellStyle14;
            this.pointsDataGrid.Location = new System.Drawing.Point(6, 17);
            this.pointsDataGrid.MultiSelect = false;
            this.pointsDataGrid.Name = "pointsDataGrid";
            dataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle15.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(238)));
            dataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.pointsDataGrid.RowHeadersDefaultCellStyle = dataGridViewCellStyle15;
            this.pointsDataGrid.RowHeadersVisible = false;
            this.pointsDataGrid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.pointsDataGrid.Size = new System.Drawing.Size(304, 285);
            this.pointsDataGrid.TabIndex = 12;
            this.pointsDataGrid.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.pointsDataGrid_CellFormatting);
            this.pointsDataGrid.CellParsing += new System.Windows.Forms.DataGridViewCellParsingEventHandler(this.pointsDataGrid_CellParsing);
            this.pointsDataGrid.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.pointsDataGrid_DataError);
            this.pointsDataGrid.CurrentCellChanged += new System.EventHandler(this.pointsDataGrid_CurrentCellChanged);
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
            this.Lat.HeaderText = "Lat";
            this.Lat.Name = "Lat";
            this.Lat.Width = 90;
            // 
            // Lon
            // 
            this.Lon.DataPropertyName = "Lon";
            this.Lon.HeaderText = "Lon";
            this.Lon.Name = "Lon";
            this.Lon.Width = 110;
            // 
            // decRadioButton
            // 
            this.decRadioButton.AutoSize = true;
            this.decRadioButton.Location = new System.Drawing.Point(316, 41);
            this.decRadioButton.Name = "decRadioButton";
            this.decRadioButton.Size = new System.Drawing.Size(61, 17);
            this.decRadioButton.TabIndex = 13;
            this.decRadioButton.TabStop = true;
            this.decRadioButton.Text = "decimal";
            this.decRadioButton.UseVisualStyleBackColor = true;
            // 
            // sexRadioButton
            // 
            this.sexRadioButton.AutoSize = true;
            this.sexRadioButton.Location = new System.Drawing.Point(316, 18);
            this.sexRadioButton.Name = "sexRadioButton";
            this.sexRadioButton.Size = new System.Drawing.Size(82, 17);
            this.sexRadioButton.TabIndex = 14;
            this.sexRadioButton.TabStop = true;
            this.sexRadioButton.Text = "sexagesimal";
            this.sexRadioButton.UseVisualStyleBackColor = true;
            this.sexRadioButton.CheckedChanged += new System.EventHandler(this.sexRadioButton_CheckedChanged);
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.procDelButton);
            this.groupBox3.Controls.Add(this.procDownButton);
            this.groupBox3.Controls.Add(this.procUpButton);
            this.groupBox3.Controls.Add(this.procNewButton);
            this.groupBox3.Controls.Add(this.starRadioButton);
            this.groupBox3.Controls.Add(this.sidRadioButton);
            this.groupBox3.Controls.Add(this.dataGrid);
            this.groupBox3.Location = new System.Drawing.Point(128, 27);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(285, 242);
            this.groupBox3.TabIndex = 15;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "Procedures";
            // 
            // procDelButton
            // 
            this.procDelButton.Enabled = false;
            this.procDelButton.Location = new System.Drawing.Point(200, 199);
            this.procDelButton.Name = "procDelButton";
            this.procDelButton.Size = new System.Drawing.Size(48, 23);
            this.procDelButton.TabIndex = 17;
            this.procDelButton.Text = "Del";
            this.procDelButton.UseVisualStyleBackColor = true;
            this.procDelButton.Click += new System.EventHandler(this.procDelButton_Click);
            // 
            // procDownButton
            // 
            this.procDownButton.Enabled = false;
            this.procDownButton.Location = new System.Drawing.Point(200, 142);
            this.procDownButton.Name = "procDownButton";
            this.procDownButton.Size = new System.Drawing.Size(48, 23);
            this.procDownButton.TabIndex = 16;
            this.procDownButton.Text = "Down";
            this.procDownButton.UseVisualStyleBackColor = true;
            this.procDownButton.Click += new System.EventHandler(this.procDownButton_Click);
            // 
            // procUpButton
            // 
            this.procUpButton.Enabled = false;
            this.procUpButton.Location = new System.Drawing.Point(200, 113);
            this.procUpButton.Name = "procUpButton";
            this.procUpButton.Size = new System.Drawing.Size(48, 23);
            this.procUpButton.TabIndex = 15;
            this.procUpButton.Text = "Up";
            this.procUpButton.UseVisualStyleBackColor = true;
            this.procUpButton.Click += new System.EventHandler(this.procUpButton_Click);
            // 
            // procNewButton
            // 
            this.procNewButton.Enabled = false;
            this.procNewButton.Location = new System.Drawing.Point(200, 61);
            this.procNewButton.Name = "procNewButton";
            this.procNewButton.Size = new System.Drawing.Size(48, 23);
            this.procNewButton.TabIndex = 14;
            this.procNewButton.Text = "New";
            this.procNewButton.UseVisualStyleBackColor = true;
            this.procNewButton.Click += new System.EventHandler(this.procNewButton_Click);
            // 
            // starRadioButton
            // 
            this.starRadioButton.AutoSize = true;
            this.starRadioButton.Location = new System.Drawing.Point(200, 15);
            this.starRadioButton.Name = "starRadioButton";
            this.starRadioButton.Size = new System.Drawing.Size(59, 17);
            this.starRadioButton.TabIndex = 13;
            this.starRadioButton.TabStop = true;
            this.starRadioButton.Text = "STARs";
            this.starRadioButton.UseVisualStyleBackColor = true;
            this.starRadioButton.CheckedChanged += new System.EventHandler(this.starRadioButton_CheckedChanged);
            // 
            // sidRadioButton
            // 
            this.sidRadioButton.AutoSize = true;
            this.sidRadioButton.Location = new System.Drawing.Point(200, 38);
            this.sidRadioButton.Name = "sidRadioButton";
            this.sidRadioButton.Size = new System.Drawing.Size(48, 17);
            this.sidRadioButton.TabIndex = 12;
            this.sidRadioButton.TabStop = true;
            this.sidRadioButton.Text = "SIDs";
            this.sidRadioButton.UseVisualStyleBackColor = true;
            this.sidRadioButton.CheckedChanged += new System.EventHandler(this.sidRadioButton_CheckedChanged);
            // 
            // groupBox4
            // 
            this.groupBox4.Controls.Add(this.ptDelButton);
            this.groupBox4.Controls.Add(this.decRadioButton);
            this.groupBox4.Controls.Add(this.sexRadioButton);
            this.groupBox4.Controls.Add(this.ptDownButton);
            this.groupBox4.Controls.Add(this.pointsDataGrid);
            this.groupBox4.Controls.Add(this.ptUpButton);
            this.groupBox4.Controls.Add(this.ptNewButton);
            this.groupBox4.Location = new System.Drawing.Point(12, 275);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size(401, 311);
            this.groupBox4.TabIndex = 16;
            this.groupBox4.TabStop = false;
            this.groupBox4.Text = "Points";
            // 
            // ptDelButton
            // 
            this.ptDelButton.Enabled = false;
            this.ptDelButton.Location = new System.Drawing.Point(316, 232);
            this.ptDelButton.Name = "ptDelButton";
            this.ptDelButton.Size = new System.Drawing.Size(49, 23);
            this.ptDelButton.TabIndex = 18;
            this.ptDelButton.Text = "Del";
            this.ptDelButton.UseVisualStyleBackColor = true;
            this.ptDelButton.Click += new System.EventHandler(this.ptDelButton_Click);
            // 
            // ptDownButton
            // 
            this.ptDownButton.Enabled = false;
            this.ptDownButton.Location = new System.Drawing.Point(316, 177);
            this.ptDownButton.Name = "ptDownButton";
            this.ptDownButton.Size = new System.Drawing.Size(49, 23);
            this.ptDownButton.TabIndex = 17;
            this.ptDownButton.Text = "Down";
            this.ptDownButton.UseVisualStyleBackColor = true;
            this.ptDownButton.Click += new System.EventHandler(this.ptDownButton_Click);
            // 
            // ptUpButton
            // 
            this.ptUpButton.Enabled = false;
            this.ptUpButton.Location = new System.Drawing.Point(316, 148);
            this.ptUpButton.Name = "ptUpButton";
            this.ptUpButton.Size = new System.Drawing.Size(49, 23);
            this.ptUpButton.TabIndex = 16;
            this.ptUpButton.Text = "Up";
            this.ptUpButton.UseVisualStyleBackColor = true;
            this.ptUpButton.Click += new System.EventHandler(this.ptUpButton_Click);
            // 
            // ptNewButton
            // 
            this.ptNewButton.Enabled = false;
            this.ptNewButton.Location = new System.Drawing.Point(316, 94);
            this.ptNewButton.Name = "ptNewButton";
            this.ptNewButton.Size = new System.Drawing.Size(49, 23);
            this.ptNewButton.TabIndex = 15;
            this.ptNewButton.Text = "New";
            this.ptNewButton.UseVisualStyleBackColor = true;
            this.ptNewButton.Click += new System.EventHandler(this.ptNewButton_Click);
            // 
            // mapButton
            // 
            this.mapButton.Enabled = false;
            this.mapButton.Location = new System.Drawing.Point(12, 153);
            this.mapButton.Name = "mapButton";
            this.mapButton.Size = new System.Drawing.Size(98, 55);
            this.mapButton.TabIndex = 18;
            this.mapButton.Text = "Show/Hide Map";
            this.mapButton.UseVisualStyleBackColor = true;
            this.mapButton.Click += new System.EventHandler(this.mapButton_Click);
            // 
            // MainMenu
            // 
            this.MainMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.airportToolStripMenuItem,
            this.windowToolStripMenuItem,
            this.aboutToolStripMenuItem});
            this.MainMenu.Location = new System.Drawing.Point(0, 0);
            this.MainMenu.Name = "MainMenu";
            this.MainMenu.RenderMode = System.Windows.Forms.ToolStripRenderMode.Professional;
            this.MainMenu.Size = new System.Drawing.Size(423, 24);
            this.MainMenu.TabIndex = 19;
            this.MainMenu.Text = "menuStrip1";
            // 
            // airportToolStripMenuItem
            // 
            this.airportToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.createNewAirportToolStripMenuItem,
            this.deleteAirportToolStripMenuItem,
            this.toolStripSeparator1,
            this.importProceduresToolStripMenuItem,
            this.exportPorceduresToolStripMenuItem,
            this.toolStripSeparator2,
            this.broToolStripMenuItem});
            this.airportToolStripMenuItem.Name = "airportToolStripMenuItem";
            this.airportToolStripMenuItem.Size = new System.Drawing.Size(52, 20);
            this.airportToolStripMenuItem.Text = "Airport";
            // 
            // createNewAirportToolStripMenuItem
            // 
            this.createNewAirportToolStripMenuItem.Name = "createNewAirportToolStripMenuItem";
            this.createNewAirportToolStripMenuItem.Size = new System.Drawing.Size(165, 22);
            this.createNewAirportToolStripMenuItem.Text = "Create airport";
            this.createNewAirportToolStripMenuItem.Click += new System.EventHandler(this.createNewAirportToolStripMenuItem_Click);
            // 
            // deleteAirportToolStripMenuItem
            // 
            this.deleteAirportToolStripMenuItem.Name = "deleteAirportToolStripMenuItem";
            this.deleteAirportToolStripMenuItem.Size = new System.Drawing.Size(165, 22);
            this.deleteAirportToolStripMenuItem.Text = "Delete airport";
            this.deleteAirportToolStripMenuItem.Click += new System.EventHandler(this.deleteAirportToolStripMenuItem_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(162, 6);
            // 
            // importProceduresToolStripMenuItem
            // 
            this.importProceduresToolStripMenuItem.Name = "importProceduresToolStripMenuItem";
            this.importProceduresToolStripMenuItem.Size = new System.Drawing.Size(165, 22);
            this.importProceduresToolStripMenuItem.Text = "Import procedures";
            this.importProceduresToolStripMenuItem.Click += new System.EventHandler(this.importProceduresToolStripMenuItem_Click);
            // 
            // exportPorceduresToolStripMenuItem
            // 
            this.exportPorceduresToolStripMenuItem.Name = "exportPorceduresToolStripMenuItem";
            this.exportPorceduresToolStripMenuItem.Size = new System.Drawing.Size(165, 22);
            this.exportPorceduresToolStripMenuItem.Text = "Export porcedures";
            this.exportPorceduresToolStripMenuItem.Click += new System.EventHandler(this.exportPorceduresToolStripMenuItem_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(162, 6);
            // 
            // broToolStripMenuItem
            // 
            this.broToolStripMenuItem.Name = "broToolStripMenuItem";
            this.broToolStripMenuItem.Size = new System.Drawing.Size(165, 22);
            this.broToolStripMenuItem.Text = "browse for FS2004";
            this.broToolStripMenuItem.Click += new System.EventHandler(this.broToolStripMenuItem_Click);
            // 
            // windowToolStripMenuItem
            // 
            this.windowToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mapToolStripMenuItem,
            this.databaseToolStripMenuItem});
            this.windowToolStripMenuItem.Name = "windowToolStripMenuItem";
            this.windowToolStripMenuItem.Size = new System.Drawing.Size(57, 20);
            this.windowToolStripMenuItem.Text = "Window";
            // 
            // mapToolStripMenuItem
            // 
            this.mapToolStripMenuItem.Name = "mapToolStripMenuItem";
            this.mapToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.D1)));
            this.mapToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.mapToolStripMenuItem.Text = "Map";
            this.mapToolStripMenuItem.Click += new System.EventHandler(this.mapToolStripMenuItem_Click);
            // 
            // databaseToolStripMenuItem
            // 
            this.databaseToolStripMenuItem.Name = "databaseToolStripMenuItem";
            this.databaseToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.D2)));
            this.databaseToolStripMenuItem.Size = new System.Drawing.Size(160, 22);
            this.databaseToolStripMenuItem.Text = "Points List";
            this.databaseToolStripMenuItem.Click += new System.EventHandler(this.databaseToolStripMenuItem_Click);
            // 
            // aboutToolStripMenuItem
            // 
            this.aboutToolStripMenuItem.Name = "aboutToolStripMenuItem";
            this.aboutToolStripMenuItem.Size = new System.Drawing.Size(48, 20);
            this.aboutToolStripMenuItem.Text = "About";
            this.aboutToolStripMenuItem.Click += new System.EventHandler(this.aboutToolStripMenuItem_Click);
            // 
            // pointsListButton
            // 
            this.pointsListButton.Location = new System.Drawing.Point(12, 214);
            this.pointsListButton.Name = "pointsListButton";
            this.pointsListButton.Size = new System.Drawing.Size(98, 55);
            this.pointsListButton.TabIndex = 20;
            this.pointsListButton.Text = "Show/Hide Points List";
            this.pointsListButton.UseVisualStyleBackColor = true;
            this.pointsListButton.Click += new System.EventHandler(this.pointsListButton_Click);
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(423, 595);
            this.Controls.Add(this.pointsListButton);
            this.Controls.Add(this.mapButton);
            this.Controls.Add(this.groupBox4);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.MainMenu);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MainMenuStrip = this.MainMenu;
            this.MaximizeBox = false;
            this.Name = "Form1";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "SID/STAR";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.Form1_FormClosing);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGrid)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pointsDataGrid)).EndInit();
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            this.groupBox4.ResumeLayout(false);
            this.groupBox4.PerformLayout();
            this.MainMenu.ResumeLayout(false);
            this.MainMenu.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        /// <summary>
        /// Restores the saved session if config.ini can be read, and asks for the data folder when
        /// none is known. Without a valid folder the airport controls stay disabled.
        /// </summary>
        public Form1()
        {
            InitializeComponent();
            // A fixed en-US culture makes '.' the decimal separator for the F6 display and for the
            // grid's own parsing of typed decimal degrees, whatever the system locale is.
            CultureInfo c = new CultureInfo("en-US", false);
            Thread.CurrentThread.CurrentCulture = c;            
            airports = new List<Airport>();
            mapWindow = new MapWindow();
            pointsList = new PointsList();
            // Enter in the list or in its selection box inserts a point the same way a
            // double-click does.
            pointsList.ListView.CellDoubleClick += pointsListView_CellDoubleClick;
            pointsList.ListView.KeyPress += pointsListView_KeyPress;
            pointsList.SelectionTextBox.KeyPress += pointsListSelectionTextBox_KeyPress;
            DesktopLocation = new System.Drawing.Point(10, 10);
            mapWindow.DesktopLocation = new System.Drawing.Point(448, 10);
            pointsList.DesktopLocation = new System.Drawing.Point(448, 10);
            sexRadioButton.Select();
            starRadioButton.Select();
            // F6 takes effect only in decimal mode; in sexagesimal mode the formatting handler
            // supplies the text instead.
            pointsDataGrid.Columns["Lat"].DefaultCellStyle.Format = "F6";
            pointsDataGrid.Columns["Lon"].DefaultCellStyle.Format = "F6";
            FileInfo info = new FileInfo("config.ini");
            if (info.Exists)
            {
                // Any read or parse failure is swallowed, including a missing second line.
                // Whatever was applied before the failure stays in place and the rest keeps its
                // defaults.
                try
                {
                    // The first line is "path=" followed by the folder, so Substring(5) drops that
                    // five-character prefix. The second line holds ten integers in the order
                    // Form1_FormClosing writes them: main window X and Y, then map width, height,
                    // X and Y, then points list width, height, X and Y.
                    FileStream file = new FileStream("config.ini", FileMode.Open, FileAccess.Read);
                    StreamReader reader = new StreamReader(file);
                    path = reader.ReadLine().Substring(5);
                    string line = reader.ReadLine();
                    string[] items = line.Split(',');
                    // Int32.Parse accepts the blank written after some of the commas, so an item
                    // such as " 6" parses as 6.
                    DesktopLocation = new System.Drawing.Point(Int32.Parse(items[0]), Int32.Parse(items[1]));
                    mapWindow.Width = Int32.Parse(items[2]);
                    mapWindow.Height = Int32.Parse(items[3]);
                    mapWindow.DesktopLocation = new System.Drawing.Point(Int32.Parse(items[4]), Int32.Parse(items[5]));
                    pointsList.Width = Int32.Parse(items[6]);
                    pointsList.Height = Int32.Parse(items[7]);
                    pointsList.DesktopLocation = new System.Drawing.Point(Int32.Parse(items[8]), Int32.Parse(items[9]));
                    file.Close();
                }
                catch (Exception) {}
            }
            // The first check opens the folder browser. The second runs after it because the user
            // may cancel or pick a folder without the expected subfolder.
            if (path == null || path == "")
            {
                broToolStripMenuItem_Click(null, null);
            }
            if (path == null || path == "")
            {
                icaoTextField.Enabled = false;
                loadButton.Enabled = false;
                pointsListButton.Enabled = false;
            }
            icaoTextField.Select();
        }

        private void pointsListView_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Character 13 is the Enter key; marking it handled stops the control from processing
            // the key further.
            if (e.KeyChar == (char)13)
            {
                pointsListView_CellDoubleClick(null, null);
                e.Handled = true;
            }
        }

        private void pointsListSelectionTextBox_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)13)
            {
                pointsListView_CellDoubleClick(null, null);
                e.Handled = true;
            }
        }

        /// <summary>
        /// Inserts the stored point selected in the points list below the current waypoint, or at
        /// the top if there is no current waypoint. Nothing happens without a current procedure or
        /// a current row in the points list. The arguments are never used, so the Enter-key
        /// handlers pass null.
        /// </summary>
        private void pointsListView_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            if (currentAirport == null || dataGrid.CurrentRow == null || pointsList.ListView.CurrentRow == null)
                return;
            int index = 0;
            if (pointsDataGrid.CurrentRow != null)
            {
                index = pointsDataGrid.CurrentRow.Index + 1;
            }
            // The list view's row index is used directly as an index into pointsList.Points, so
            // the view's row order must match that list.
            Point p = pointsList.Points[pointsList.ListView.CurrentRow.Index];
            // Inserting into the bound BindingList adds the grid row. Because the map was handed
            // this same list in dataGrid_RowEnter, the point also appears there on its next
            // repaint.
            BindingList<Point> points = (BindingList<Point>)pointsDataGrid.DataSource;
            points.Insert(index, p);
            // A cell of the new row becomes the current cell, so the next insert goes below it.
            pointsDataGrid.CurrentCell = pointsDataGrid.Rows[index].Cells[1];
            pointsDataGrid.Select();
            Text = "* SID/STAR";
            modified = true;
        }

        private void Form1_Load(object sender, EventArgs e)
        {

        }

        private void icaoTextField_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter in the ICAO box acts as the Load button. The box forces upper case and accepts
            // at most four characters.
            if (e.KeyChar == (char)13)
            {
                loadButton.PerformClick();
                e.Handled = true;
            }
        }

        /// <summary>
        /// Returns false only when the user picks Cancel, and callers treat that as abort. Yes
        /// saves through the Save button's handler, and No drops the changes by clearing the flag
        /// so nothing is asked again. Without unsaved changes it returns true at once.
        /// </summary>
        private bool askForSave()
        {
            if (modified)
            {
                // Cancel is the default button, so pressing Enter in the box keeps the edits.
                DialogResult result = MessageBox.Show("Do you wish to save changes?", "Save?",
                MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3);
                switch (result)
                {
                    case DialogResult.Yes:
                        saveButton.PerformClick();
                        break;
                    case DialogResult.No:
                        modified = false;
                        Text = "SID/STAR";
                        break;
                    case DialogResult.Cancel:
                        // Restores the code of the airport still shown, because the caller was
                        // about to replace it with whatever had been typed.
                        icaoTextField.Text = currentAirport.icao;
                        return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Brings every control in line with currentAirport after it changes. With no airport, the
        /// grids get empty lists and the map loses its procedure. With one, the procedure grid is
        /// bound to the list the radio buttons pick, and the point buttons stay off if that list is
        /// empty because no procedure exists whose points they could edit.
        /// </summary>
        private void enableButtons()
        {
            if (currentAirport == null)
            {
                dataGrid.Enabled = false;
                pointsDataGrid.Enabled = false;
                procDelButton.Enabled = false;
                procNewButton.Enabled = false;
                procUpButton.Enabled = false;
                procDownButton.Enabled = false;
                ptDelButton.Enabled = false;
                ptNewButton.Enabled = false;
                ptUpButton.Enabled = false;
                ptDownButton.Enabled = false;
                saveButton.Enabled = false;
                mapButton.Enabled = false;
                dataGrid.DataSource = new BindingList<Procedure>();
                pointsDataGrid.DataSource = new BindingList<Point>();
                mapWindow.Procedure = null;
                // An empty ICAO box marks a deliberate clear, as after deleting an airport, so the
                // error appears only when a typed code was not found.
                if (icaoTextField.Text != "")
                {
                    MessageBox.Show("Airport not found", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
            else
            {
                procDelButton.Enabled = true;
                procNewButton.Enabled = true;
                procUpButton.Enabled = true;
                procDownButton.Enabled = true;
                dataGrid.Enabled = true;
                pointsDataGrid.Enabled = true;
                saveButton.Enabled = true;
                mapButton.Enabled = true;
                if (starRadioButton.Checked)
                {                    
                    dataGrid.DataSource = currentAirport.STARs;
                    if (currentAirport.STARs.Count == 0)
                    {
                        pointsDataGrid.DataSource = new BindingList<Point>();
                        ptDelButton.Enabled = false;
                        ptNewButton.Enabled = false;
                        ptUpButton.Enabled = false;
                        ptDownButton.Enabled = false;

                    }
                    else
                    {
                        ptDelButton.Enabled = true;
                        ptNewButton.Enabled = true;
                        ptUpButton.Enabled = true;
                        ptDownButton.Enabled = true;
                    }
                }
                else
                {
                    dataGrid.DataSource = currentAirport.SIDs;
                    if (currentAirport.SIDs.Count == 0)
                    {
                        pointsDataGrid.DataSource = new BindingList<Point>();
                        ptDelButton.Enabled = false;
                        ptNewButton.Enabled = false;
                        ptUpButton.Enabled = false;
                        ptDownButton.Enabled = false;
 
                    }
                    else
                    {
                        ptDelButton.Enabled = true;
                        ptNewButton.Enabled = true;
                        ptUpButton.Enabled = true;
                        ptDownButton.Enabled = true;

                    }
                }
            }
        }

        private void loadButton_Click(object sender, EventArgs e)
        {
            // Reloading the unchanged airport already shown would only repeat the same read, so it
            // is skipped. Any other load first lets the user save, discard or cancel.
            if (currentAirport != null && !modified && icaoTextField.Text == currentAirport.icao)
            {
                return;
            }
            else if (!askForSave())
            {
                return;
            }
            // FileManager.load returns the list for the file that would hold this code and sets
            // currentAirport to the matching entry, or to null when the code is absent, which
            // enableButtons then reports.
            airports = FileManager.load(icaoTextField.Text, path, out currentAirport);
            enableButtons();
        }

        private void saveButton_Click(object sender, EventArgs e)
        {
            // Writes the whole airports list, including the other airports that share the file.
            FileManager.save(currentAirport.icao, path, airports);
            Text = "SID/STAR";
            modified = false;
        }

        private void starRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            // CheckedChanged fires on both radio buttons whenever the choice flips, so each
            // handler acts only for the button that became checked.
            if (starRadioButton.Checked && currentAirport != null) {
                dataGrid.DataSource = currentAirport.STARs;
                // An empty list has no row to enter, so the point grid is cleared here rather than
                // by dataGrid_RowEnter.
                if (currentAirport.STARs.Count == 0)
                {
                    pointsDataGrid.DataSource = new BindingList<Point>();
                    ptDelButton.Enabled = false;
                    ptNewButton.Enabled = false;
                    ptUpButton.Enabled = false;
                    ptDownButton.Enabled = false;
                }
                else
                {
                    ptDelButton.Enabled = true;
                    ptNewButton.Enabled = true;
                    ptUpButton.Enabled = true;
                    ptDownButton.Enabled = true;
                }
            }
        }

        private void sidRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            if (sidRadioButton.Checked && currentAirport != null)
            {
                dataGrid.DataSource = currentAirport.SIDs;
                if (currentAirport.SIDs.Count == 0)
                {
                    pointsDataGrid.DataSource = new BindingList<Point>();
                    ptDelButton.Enabled = false;
                    ptNewButton.Enabled = false;
                    ptUpButton.Enabled = false;
                    ptDownButton.Enabled = false;
                }
                else
                {
                    ptDelButton.Enabled = true;
                    ptNewButton.Enabled = true;
                    ptUpButton.Enabled = true;
                    ptDownButton.Enabled = true;
                }
            }
        }

        private void dataGrid_RowEnter(object sender, DataGridViewCellEventArgs e)
        {
            // Hands the entered procedure's points to both the point grid and the map; the chained
            // assignment gives both the same reference, so grid edits change what the map draws.
            // e.RowIndex indexes SIDs or STARs directly, so it relies on the procedure grid being
            // bound to the list the radio buttons select.
            if (sidRadioButton.Checked) {
                pointsDataGrid.DataSource = mapWindow.Procedure = currentAirport.SIDs[e.RowIndex].Points;
            } else {
                pointsDataGrid.DataSource = mapWindow.Procedure = currentAirport.STARs[e.RowIndex].Points;
            }            
            mapWindow.Refresh();
        }

        private void procNewButton_Click(object sender, EventArgs e)
        {
            // A new procedure goes right below the current row, or first when no row is current.
            // For example, with row 2 current it becomes row 3.
            int index = 0;
            if (dataGrid.CurrentRow != null)
            {
                index = dataGrid.CurrentRow.Index + 1;
            }
            Procedure p = new Procedure("NEW", "0");
            BindingList<Procedure> procs = (BindingList<Procedure>)dataGrid.DataSource;
            procs.Insert(index, p);
            // Column 1 is Rnw. Making the new row current fires dataGrid_RowEnter, which binds the
            // new procedure's empty point list.
            dataGrid.CurrentCell = dataGrid.Rows[index].Cells[1];
            dataGrid.Select();
            // The list now holds at least one procedure, so point editing is allowed again.
            ptDelButton.Enabled = true;
            ptNewButton.Enabled = true;
            ptUpButton.Enabled = true;
            ptDownButton.Enabled = true;
            Text = "* SID/STAR";
            modified = true;
        }

        private void procDelButton_Click(object sender, EventArgs e)
        {
            if (dataGrid.CurrentRow != null)
            {
                BindingList<Procedure> procs = (BindingList<Procedure>)dataGrid.DataSource;
                procs.RemoveAt(dataGrid.CurrentRow.Index);
                Text = "* SID/STAR";
                modified = true;
                // With no procedure left, the point grid would still show the removed one's
                // points, so it is reset and point editing is turned off.
                if (procs.Count == 0)
                {
                    pointsDataGrid.DataSource = new BindingList<Point>();
                    ptDelButton.Enabled = false;
                    ptNewButton.Enabled = false;
                    ptUpButton.Enabled = false;
                    ptDownButton.Enabled = false;
                }
            }
        }

        private void procUpButton_Click(object sender, EventArgs e)
        {
            if (dataGrid.CurrentRow != null)
            {
                int position = dataGrid.CurrentRow.Index;
                // Swaps with the previous row and moves the current cell with the item, keeping
                // the same column.
                if (position > 0)
                {
                    Text = "* SID/STAR";
                    modified = true;
                    BindingList<Procedure> procs = (BindingList<Procedure>)dataGrid.DataSource;
                    Procedure temp = procs[position];
                    procs[position] = procs[position - 1];
                    procs[position - 1] = temp;
                    dataGrid.CurrentCell = dataGrid.Rows[position - 1].Cells[dataGrid.CurrentCell.ColumnIndex];
                }
            }
        }

        private void procDownButton_Click(object sender, EventArgs e)
        {
            if (dataGrid.CurrentRow != null)
            {
                int position = dataGrid.CurrentRow.Index;
                BindingList<Procedure> procs = (BindingList<Procedure>)dataGrid.DataSource;
                // For example, with 5 procedures and row 3 current, items 3 and 4 swap and row 4
                // becomes current; the last row cannot move down.
                if (position < procs.Count - 1)
                {
                    Text = "* SID/STAR";
                    modified = true;
                    Procedure temp = procs[position];
                    procs[position] = procs[position + 1];
                    procs[position + 1] = temp;
                    dataGrid.CurrentCell = dataGrid.Rows[position + 1].Cells[dataGrid.CurrentCell.ColumnIndex];
                }
            }
        }

        private void dataGrid_CellParsing(object sender, DataGridViewCellParsingEventArgs e)
        {
            // CellParsing fires when an edited value is committed, so any procedure edit marks the
            // data modified. The value itself is left to the grid's default parsing.
            if (!modified)
            {
                Text = "* SID/STAR";
                modified = true;
            }
        }

        private void ptNewButton_Click(object sender, EventArgs e)
        {
            // The new point FIX at 0,0 goes below the current point, or first if none is current.
            // Column 1 is Lat, so the user can type its coordinates next.
            int index = 0;
            if (pointsDataGrid.CurrentRow != null)
            {
                index = pointsDataGrid.CurrentRow.Index + 1;
            }
            Point p = new Point("FIX", 0, 0);
            // The cast requires the grid's source to be a BindingList<Point>, as are the empty
            // lists set elsewhere in this form.
            BindingList<Point> points = (BindingList<Point>)pointsDataGrid.DataSource;
            points.Insert(index, p);
            pointsDataGrid.CurrentCell = pointsDataGrid.Rows[index].Cells[1];
            pointsDataGrid.Select();
            Text = "* SID/STAR";
            modified = true;
        }

        private void ptDelButton_Click(object sender, EventArgs e)
        {
            if (pointsDataGrid.CurrentRow != null)
            {
                Text = "* SID/STAR";
                modified = true;
                BindingList<Point> points = (BindingList<Point>)pointsDataGrid.DataSource;
                // Removing the item from the bound list removes its row; no confirmation is asked.
                points.RemoveAt(pointsDataGrid.CurrentRow.Index);
            }
        }

        private void ptUpButton_Click(object sender, EventArgs e)
        {
            if (pointsDataGrid.CurrentRow != null)
            {
                int position = pointsDataGrid.CurrentRow.Index;
                // The first point cannot move up. Otherwise this is the same swap as
                // procUpButton_Click, applied to the current procedure's points.
                if (position > 0)
                {
                    Text = "* SID/STAR";
                    modified = true;
                    BindingList<Point> points = (BindingList<Point>)pointsDataGrid.DataSource;
                    Point temp = points[position];
                    points[position] = points[position - 1];
                    points[position - 1] = temp;
                    pointsDataGrid.CurrentCell = pointsDataGrid.Rows[position - 1].Cells[pointsDataGrid.CurrentCell.ColumnIndex];
                }
            }
        }

        private void ptDownButton_Click(object sender, EventArgs e)
        {
            if (pointsDataGrid.CurrentRow != null)
            {
                int position = pointsDataGrid.CurrentRow.Index;
                BindingList<Point> points = (BindingList<Point>)pointsDataGrid.DataSource;
                // The last point cannot move down; the swap and the move of the current cell
                // mirror procDownButton_Click.
                if (position < points.Count - 1)
                {
                    Text = "* SID/STAR";
                    modified = true;
                    Point temp = points[position];
                    points[position] = points[position + 1];
                    points[position + 1] = temp;
                    pointsDataGrid.CurrentCell = pointsDataGrid.Rows[position + 1].Cells[pointsDataGrid.CurrentCell.ColumnIndex];
                }
            }
        }

        /// <summary>
        /// Shows a decimal-degree value as D° MM' SS" hh, where hh is hundredths of a second. This
        /// runs only for columns other than index 0, the name, and only in sexagesimal mode. The
        /// cell value is cast to double, so any column that reaches this code must hold a double.
        /// </summary>
        private void pointsDataGrid_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex != 0 && sexRadioButton.Checked)
            {
                double orig = (double)e.Value;
                // Degrees, minutes and seconds come from the absolute value, and the sign is added
                // back from the original. So -0.5 shows as -0° 30' 00" 00 even though its
                // whole-degree part is 0.
                double degree = Math.Abs(Math.Truncate(orig));
                orig = Math.Abs(orig) - degree;
                double minutes = Math.Truncate(orig = orig * 60);
                orig -= minutes;
                double seconds = Math.Truncate(orig = orig * 60);
                orig -= seconds;
                orig = Math.Round(orig * 100, 0);
                // Rounding the hundredths can reach 100, which carries upward. For example,
                // 1.9999999 gives 59 minutes, 59 seconds and 99.964 hundredths, which rounds to
                // 100, and the carries turn it into 2° 00' 00" 00.
                if (orig == 100)
                {
                    orig = 0;
                    seconds++;
                    if (seconds == 60)
                    {
                        seconds = 0;
                        minutes++;
                        if (minutes == 60)
                        {
                            minutes = 0;
                            degree++;
                        }
                    }
                }
                StringBuilder sb = new StringBuilder();
                string sign = "";
                if ((double)e.Value < 0)
                    sign = "-";
                // D2 pads minutes, seconds and hundredths to two digits; degrees are not padded.
                sb.AppendFormat("{0}{1}° {2:D2}' {3:D2}\" {4:D2}", sign,
                    (int)degree, (int)minutes, (int)seconds, (int)orig);
                e.Value = sb.ToString();
                e.FormattingApplied = true;
            }
        }

        private void pointsDataGrid_CellParsing(object sender, DataGridViewCellParsingEventArgs e)
        {
            // The flag is set before any conversion, so even an entry that cannot be parsed marks
            // the data modified.
            if (!modified)
            {
                Text = "* SID/STAR";
                modified = true;
            }
            // Only sexagesimal entries in the coordinate columns are converted here. Decimal
            // entries and names fall through to the grid's own parsing, and text with no digits
            // does as well.
            if (e.ColumnIndex != 0 && sexRadioButton.Checked) {
                string text = e.Value.ToString();
                // Every run of digits is collected and joined, then six zeros are appended so that
                // missing minutes, seconds or hundredths read as 00.
                Regex regex = new Regex("\\d+");
                MatchCollection col = regex.Matches(text);
                if (col.Count > 0)
                {
                    StringBuilder sb = new StringBuilder();
                    foreach (Match m in col)
                    {
                        sb.Append(m.ToString());
                    }
                    sb.Append("000000");
                    string nr = sb.ToString();
                    // The first digit run is taken whole as degrees, and the joined digits after
                    // it are read two at a time as minutes, seconds and hundredths, whatever
                    // separators stood between them. For example, 52° 10' 30" 50 gives 52 + 10/60
                    // + 30/3600 + 50/360000 = 52.175139, while "52 1 3" joins to 5213000000 and
                    // reads as 13 minutes.
                    double val = Double.Parse(nr.Substring(0, col[0].Length)) + Double.Parse(nr.Substring(col[0].Length, 2)) / 60 +
                    Double.Parse(nr.Substring(col[0].Length + 2, 2)) / 3600 + Double.Parse(nr.Substring(col[0].Length + 4, 2)) / 360000;
                    // The value is negative only when '-' is the very first character of the text.
                    if (text[0] == '-')
                        val *= -1;
                    e.Value = Math.Round(val, 6);
                    e.ParsingApplied = true;
                    pointsDataGrid.RefreshEdit();
                }
            }
        }

        private void sexRadioButton_CheckedChanged(object sender, EventArgs e)
        {
            // Decimal and sexagesimal share one group, so this single handler sees every switch,
            // and the repaint reruns the formatting handler for each cell.
            pointsDataGrid.Refresh();
        }

        private void Form1_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Closing is cancelled when the user cancels the save prompt. Otherwise the session is
            // written to config.ini in the layout the constructor reads back.
            if (!askForSave())
            {
                e.Cancel = true;
            }
            else
            {
                try
                {
                    FileStream file = new FileStream("config.ini", FileMode.Create, FileAccess.Write);
                    StreamWriter writer = new StreamWriter(file);
                    writer.WriteLine("path=" + path);
                    writer.WriteLine("{0},{1},{2},{3},{4},{5}, {6}, {7}, {8}, {9}", DesktopLocation.X, DesktopLocation.Y,
                         mapWindow.Width, mapWindow.Height, mapWindow.DesktopLocation.X, mapWindow.DesktopLocation.Y,
                         pointsList.Width, pointsList.Height, pointsList.DesktopLocation.X, pointsList.DesktopLocation.Y);
                    writer.Flush();
                    writer.Close();
                    mapWindow.Dispose();
                    Dispose();
                }
                catch (Exception) { }
            }
        }

        private void mapButton_Click(object sender, EventArgs e)
        {
            // Opens the map only when an airport is loaded and the map is hidden; in every other
            // case the map is hidden.
            if (currentAirport != null && !mapWindow.Visible)
            {
                mapWindow.Show();
                mapWindow.BringToFront();
            } else {
                mapWindow.Hide();
            }
        }

        private void pointsListButton_Click(object sender, EventArgs e)
        {
            if (!pointsList.Visible)
            {
                pointsList.Show();
                // path ends in "Sid_Star\\", so this passes its parent folder with the trailing
                // backslash. For example, D:\Sim\Addon\Sid_Star\ gives D:\Sim\Addon\. The button
                // is disabled while path is unset.
                pointsList.Path = path.Substring(0, path.LastIndexOf("Sid_Star\\"));
                pointsList.BringToFront();
            }
            else
            {
                pointsList.Hide();
            }
        }

        private void pointsDataGrid_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Raised when an edited value cannot be converted to the column's type, such as
            // letters typed into Lat in decimal mode. RefreshEdit puts the cell's stored value
            // back into the editor.
            MessageBox.Show("Wrong data format", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            pointsDataGrid.RefreshEdit();
        }

        /// <summary>
        /// The constructor also calls this with null arguments when no path is known. A cancelled
        /// dialog changes nothing. A folder without the expected subfolder clears path and disables
        /// loading. The stored path keeps the trailing backslash that file names are appended to.
        /// </summary>
        private void broToolStripMenuItem_Click(object sender, EventArgs e)
        {
            FolderBrowserDialog dialog = new FolderBrowserDialog();
            dialog.Description = "Select Flight Simulator 2004 main folder:";
            dialog.ShowNewFolderButton = false;
            if (dialog.ShowDialog(this) == DialogResult.OK)
            {
                if (new DirectoryInfo(dialog.SelectedPath + "\\PTT_KLN90B\\Sid_Star\\").Exists)
                {
                    icaoTextField.Enabled = true;
                    loadButton.Enabled = true;
                    pointsListButton.Enabled = true;
                    path = dialog.SelectedPath + "\\PTT_KLN90B\\Sid_Star\\";
                }
                else
                { 
                    MessageBox.Show("Incorrect folder selected or PTT_KLN90B not installed", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    path = "";
                    icaoTextField.Enabled = false;
                    loadButton.Enabled = false;
                    pointsListButton.Enabled = false;
                }
            }
        }

        private void mapToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Unlike mapButton_Click, this only shows the map and never hides it.
            if (currentAirport != null)
            {
                mapWindow.Show();
                mapWindow.BringToFront();
            }
        }

        private void aboutToolStripMenuItem_Click(object sender, EventArgs e)
        {
            AboutBox about = new AboutBox();
            about.ShowDialog(this);
        }

        private void exportPorceduresToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Only an IOException is reported. The dialog adds the .apt extension when the typed
            // name has none.
            if (currentAirport != null)
            {
                SaveFileDialog dialog = new SaveFileDialog();
                dialog.DefaultExt = "apt";
                dialog.AddExtension = true;
                dialog.Filter = "Airport procedures files (*.apt)|*.apt";
                if (dialog.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
                {
                    try
                    {
                        FileManager.export(dialog.FileName, currentAirport);
                        MessageBox.Show("Procedures exported", "OK", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                    }
                    catch (IOException)
                    {
                        MessageBox.Show("Unable to export", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    }
                }
            }
        }

        private void createNewAirportToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Needs a data folder and an answered save prompt before anything is created.
            if (string.IsNullOrEmpty(path) || !askForSave()) return;
            CreateDialog dialog = new CreateDialog();
            if (dialog.ShowDialog(this) == DialogResult.OK)
            {
                // Codes shorter than three characters are refused, which also keeps the
                // two-character Substring below in range.
                if (dialog.icao.Text.Length < 3)
                {
                    MessageBox.Show("Incorrect name", "ERRROR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }
                // Loading the new code both checks whether it already exists and fetches the file
                // list it has to join.
                airports = FileManager.load(dialog.icao.Text, path, out currentAirport);
                if (currentAirport != null)
                {
                    MessageBox.Show("Airport already exists", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    icaoTextField.Text = dialog.icao.Text;
                    enableButtons();
                    return;
                }
                // A null list is treated as no data file yet, so an empty one is created. For
                // example, EPWA gives KLN_sid_star_EP.dat.
                if (airports == null)
                {
                    File.Create(path + "KLN_sid_star_" + dialog.icao.Text.Substring(0,2) + ".dat").Close();
                    airports = new List<Airport>();
                }                
                currentAirport = new Airport(dialog.icao.Text);
                airports.Add(currentAirport);
                icaoTextField.Text = dialog.icao.Text;
                // Saved at once so the new airport is on disk even if Save is never pressed.
                FileManager.save(currentAirport.icao, path, airports);
                enableButtons();
            }
        }

        private void pointsDataGrid_CurrentCellChanged(object sender, EventArgs e)
        {
            // The map repaints on every move of the current cell, which also follows the inserts
            // and reorders in this form that set CurrentCell.
            mapWindow.Refresh();
        }

        private void deleteAirportToolStripMenuItem_Click(object sender, EventArgs e)
        {
            
            if (currentAirport == null || !askForSave()) return;
            DialogResult res = MessageBox.Show("This will delete " + currentAirport.icao + " from the procedures database\n" +
            "Do you wish to continue?", "Warning", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning);
            if (res == DialogResult.OK)
            {
                airports.Remove(currentAirport);
                // The data file holds every airport that shares these first two letters, so it is
                // deleted only when the last one is removed; a failed delete is ignored.
                if (airports.Count == 0)
                {
                    try
                    {
                        File.Delete(path + "KLN_sid_star_" + currentAirport.icao.Substring(0, 2) + ".dat");
                    }
                    catch (IOException) { }
                }
                // save still runs with the shortened list.
                FileManager.save(currentAirport.icao, path, airports);
                currentAirport = null;
                // Clearing the ICAO box before enableButtons keeps it from reporting Airport not
                // found.
                icaoTextField.Text = "";
                enableButtons();
                MessageBox.Show("Deleted", "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }

        private void importProceduresToolStripMenuItem_Click(object sender, EventArgs e)
        {
            if (string.IsNullOrEmpty(path) || !askForSave()) return;
            ImportDialog idialog = new ImportDialog();
            OpenFileDialog dialog = new OpenFileDialog();
            dialog.DefaultExt = "apt";
            dialog.Filter = "Airport procedures files (*.apt)|*.apt";
            DialogResult result = dialog.ShowDialog(this);
            if (result == DialogResult.OK)
            {
                Airport newAirport = FileManager.import(dialog.FileName);
                if (newAirport == null)
                {
                    MessageBox.Show("Unable to import", "ERROR", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
                else
                {
                    // Keeps what is shown so that Cancel can restore it, because the load below
                    // replaces both fields with the imported airport's file.
                    List<Airport> shownAirports = airports;
                    Airport shownAirport = currentAirport;
                    airports = FileManager.load(newAirport.icao, path, out currentAirport);
                    if (currentAirport != null)
                    {
                        idialog.description.Text = "Procedures for airport " + newAirport.icao + " already exist in database!\n" +
                        "- Press ADD to add new procedures to existing ones \n  (those with identical names will be overwritten)\n" +
                        "- Press CLEAN to erase all existing procedures\n- Press CANCEL to exit without doing any changes";
                        idialog.ShowDialog(this);
                        // Yes merges and Ignore replaces, matching the ADD and CLEAN choices the
                        // description offers.
                        switch (idialog.DialogResult)
                        {
                            case System.Windows.Forms.DialogResult.Yes:
                                int index;
                                foreach (Procedure p in newAirport.SIDs)
                                {
                                    // An existing procedure that IndexOf finds equal to an
                                    // imported one is dropped, and the imported one is appended at
                                    // the end, so replaced procedures move to the end. Matching
                                    // depends on how Procedure defines equality.
                                    index = currentAirport.SIDs.IndexOf(p);
                                    if(index >= 0)
                                        currentAirport.SIDs.RemoveAt(index);
                                    currentAirport.SIDs.Add(p);
                                }
                                foreach (Procedure p in newAirport.STARs)
                                {
                                    index = currentAirport.STARs.IndexOf(p);
                                    if (index >= 0)
                                        currentAirport.STARs.RemoveAt(index);
                                    currentAirport.STARs.Add(p);
                                }
                                break;
                            case System.Windows.Forms.DialogResult.Ignore:
                                // Replaces the stored airport object in the file's list, dropping
                                // all its old procedures.
                                airports[airports.IndexOf(currentAirport)] = newAirport;
                                currentAirport = newAirport;
                                break;
                            case System.Windows.Forms.DialogResult.Cancel:
                                // The airport shown before stays the one that edits and saves
                                // go to.
                                airports = shownAirports;
                                currentAirport = shownAirport;
                                return;
                        }
                    }
                    else
                    {
                        // As in createNewAirportToolStripMenuItem_Click, a null list leads to
                        // creating an empty data file named after the first two letters.
                        if (airports == null)
                        {
                            File.Create(path + "KLN_sid_star_" + newAirport.icao.Substring(0, 2) + ".dat").Close();
                            airports = new List<Airport>();
                        }
                        currentAirport = newAirport;
                        airports.Add(currentAirport);
                        icaoTextField.Text = newAirport.icao;
                    }
                    // Every import that is not cancelled is saved immediately.
                    FileManager.save(currentAirport.icao, path, airports);
                    enableButtons();
                }                
            }            
        }

        private void databaseToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // This menu item is not disabled together with pointsListButton, so it checks path
            // itself. Unlike the button, it only shows the list and never hides it.
            if (!string.IsNullOrEmpty(path))
            {
                pointsList.Show();
                pointsList.Path = path.Substring(0, path.LastIndexOf("Sid_Star\\"));
            }
        }
    }
}
