using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace SID_STAR
{
    /// <summary>
    /// Draws the points of one procedure as a route, scaled to fit the window. Form1 owns the only
    /// instance, so closing the window only hides it.
    /// </summary>
    public class MapWindow : Form
    {
        private BindingList<Point> procedure;

        /// <summary>
        /// The points drawn on each paint; null when no airport is loaded.
        /// </summary>
        public BindingList<Point> Procedure { get { return procedure; } set { procedure = value; } }

        public MapWindow()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // MapWindow
            // 
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(400, 400);
            this.DoubleBuffered = true;
            this.Name = "MapWindow";
            this.ResizeRedraw = true;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Map";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MapWindow_FormClosing);
            this.ResumeLayout(false);
        }

        private void MapWindow_FormClosing(object sender, FormClosingEventArgs e)
        {
            e.Cancel = e.CloseReason == CloseReason.UserClosing;
            if (e.Cancel)
                Hide();
        }

        /// <summary>
        /// Longitude runs to the right and latitude upwards, on one scale for both, with a margin
        /// left for the names.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (procedure == null || procedure.Count == 0)
                return;
            double minLat = procedure[0].Lat, maxLat = minLat, minLon = procedure[0].Lon, maxLon = minLon;
            foreach (Point p in procedure)
            {
                minLat = Math.Min(minLat, p.Lat);
                maxLat = Math.Max(maxLat, p.Lat);
                minLon = Math.Min(minLon, p.Lon);
                maxLon = Math.Max(maxLon, p.Lon);
            }
            const int margin = 40;
            double span = Math.Max(Math.Max(maxLat - minLat, maxLon - minLon), 1e-6);
            double scale = Math.Max(Math.Min(ClientSize.Width, ClientSize.Height) - 2 * margin, 1) / span;
            PointF[] places = new PointF[procedure.Count];
            for (int i = 0; i < places.Length; i++)
            {
                places[i] = new PointF((float)(margin + (procedure[i].Lon - minLon) * scale),
                    (float)(margin + (maxLat - procedure[i].Lat) * scale));
            }
            if (places.Length > 1)
                e.Graphics.DrawLines(Pens.Blue, places);
            for (int i = 0; i < places.Length; i++)
            {
                e.Graphics.FillEllipse(Brushes.Red, places[i].X - 3, places[i].Y - 3, 6, 6);
                e.Graphics.DrawString(procedure[i].Name, Font, Brushes.Black, places[i].X + 4, places[i].Y + 4);
            }
        }
    }
}
