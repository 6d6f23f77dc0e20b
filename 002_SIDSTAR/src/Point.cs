using System;

namespace SID_STAR
{
    /// <summary>
    /// A named waypoint in decimal degrees; the points grid binds its columns to these properties.
    /// </summary>
    public class Point
    {
        private string name;
        private double lat;
        private double lon;
        public string Name { get { return name; } set { name = value; } }
        public double Lat { get { return lat; } set { lat = value; } }
        public double Lon { get { return lon; } set { lon = value; } }

        public Point(string name, double lat, double lon)
        {
            this.name = name;
            this.lat = lat;
            this.lon = lon;
        }
    }
}
