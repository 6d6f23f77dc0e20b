/*
 * Describes one departure or arrival procedure: its identifier, its runway and an ordered,
 * bindable list of waypoints. addPoint converts coordinate text to numbers as the loaders supply
 * it. Two procedures count as equal when their identifier and runway match.
 */
using System;
using System.ComponentModel;

namespace SID_STAR
{
    public class Procedure
    {
        private string id;
        private string rnw;
        private BindingList<Point> points;
        public string Id { get { return id; } set { id = value; } }
        public string Rnw { get { return rnw; } set { rnw = value; } }
        public System.ComponentModel.BindingList<Point> Points { get { return points; } set { points = value; } }

        public Procedure() { points = new BindingList<Point>(); }

        public Procedure(string id, string rnw) {
            points = new BindingList<Point>();
            this.id = id;
            this.rnw = rnw;
        }

        /// <summary>
        /// Double.Parse reads lat and lon using the current culture, and it throws if either string
        /// is not a number.
        /// </summary>
        public void addPoint(string name, string lat, string lon) {
            points.Add(new Point(name, Double.Parse(lat), Double.Parse(lon)));
        }

        /// <summary>
        /// Waypoints are not compared, so two procedures with different routes but the same id and
        /// runway are equal.
        /// </summary>
        public override bool Equals(object obj)
        {
            if (obj == null || GetType() != obj.GetType())
            {
                return false;
            }

            Procedure p = (Procedure)obj;
            return (id == p.id) && (Rnw == p.Rnw);
        }
    }
}
