/*
 * Reads and writes an airport's SID and STAR procedures in a sectioned text format. The files are
 * grouped by region: each airport is stored in the file named from the first two characters of its
 * code. Airport.ToString produces the text that every reader here parses. loadByLines parses it
 * strictly line by line. load and import instead cut the text into procedure chunks with regular
 * expressions. save and export write the text back, and the string overload of load returns the
 * raw file text.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Text.RegularExpressions;
using System.ComponentModel;


namespace SID_STAR {
    /// <summary>
    /// Each method opens, reads or writes, and closes its own stream, so no state is shared between
    /// calls.
    /// </summary>
    static class FileManager
    {
        /// <summary>
        /// Reads the regional file line by line and relies on the exact line order that
        /// Airport.ToString writes. Returns null if the file cannot be opened, and sets
        /// currentAirport to the airport whose code equals name.
        /// </summary>
        public static List<Airport> loadByLines(string name, string path, out Airport currentAirport)
        {
            currentAirport = null;
            FileStream stream;
            try
            {
                // The file name comes from the region prefix: name "EGLL" opens path +
                // "KLN_sid_star_EG.dat".
                stream = new FileStream(path + "KLN_sid_star_" + name.Substring(0, 2) + ".dat", FileMode.Open, FileAccess.Read);
            }
            catch (Exception)
            {
                return null;
            }
            StreamReader reader = new StreamReader(stream);
            string curLine;
            List<Airport> airports = new List<Airport>();
            Regex pointRegex = new Regex("Name=\\[(.+)\\]\\sLat=\\[([-\\d\\.]+)\\]\\sLon=\\[([-\\d\\.]+)");
            while (!reader.EndOfStream)
            {
                Airport airport = new Airport();
                curLine = reader.ReadLine();
                // Takes the code from the section header: "[EGLL_SIDS]" has '_' at index 5, so
                // Substring(1, 4) gives "EGLL".
                airport.icao = curLine.Substring(1, curLine.IndexOf('_') - 1);
                // Skips the six-character "Count=" prefix.
                int count = int.Parse(reader.ReadLine().Substring(6));
                // Skips the first SID header. Each later header is consumed as the line that ends
                // the previous SID's point loop. With zero SIDs, this line consumes the
                // "[..._STARS]" header instead.
                reader.ReadLine();
                while (count > 0) {
                    Procedure proc = new Procedure();
                    proc.Id = reader.ReadLine().Substring(3);
                    proc.Rnw = reader.ReadLine().Substring(4);
                    curLine = reader.ReadLine();
                    // Point lines start with 'P'. The first line that is not a point ends the loop
                    // and has already been consumed.
                    while (curLine[0] == 'P')
                    {
                        Match match = pointRegex.Match(curLine);
                        proc.addPoint(match.Groups[1].ToString(), match.Groups[2].ToString(), match.Groups[3].ToString());
                        curLine = reader.ReadLine();
                    }
                    airport.SIDs.Add(proc);
                    count--;
                }
                count = int.Parse(reader.ReadLine().Substring(6));
                while (count > 0)
                {
                    // Each STAR header is read here, because a STAR's point loop ends on that
                    // STAR's own RNW line.
                    reader.ReadLine();
                    Procedure proc = new Procedure();
                    proc.Id = reader.ReadLine().Substring(3);
                    curLine = reader.ReadLine();
                    while (curLine[0] == 'P')
                    {
                        Match match = pointRegex.Match(curLine);
                        proc.addPoint(match.Groups[1].ToString(), match.Groups[2].ToString(), match.Groups[3].ToString());
                        curLine = reader.ReadLine();
                    }
                    // For STARs the runway line follows the points, so it is the line that stopped
                    // the loop.
                    proc.Rnw = curLine.Substring(4);
                    airport.STARs.Add(proc);
                    count--;
                }
                if (airport.icao == name)
                {
                    currentAirport = airport;
                }
                airports.Add(airport);
            }
            reader.Close();
            return airports;
        }


        /// <summary>
        /// Builds the same airport list as loadByLines, but it finds Id, RNW and points by pattern
        /// inside each procedure chunk rather than by line position.
        /// </summary>
        public static List<Airport> load(string name, string path, out Airport currentAirport)
        {
            currentAirport = null;
            FileStream stream;
            try
            {
                stream = new FileStream(path + "KLN_sid_star_" + name.Substring(0, 2) + ".dat", FileMode.Open, FileAccess.Read);
            }
            catch (Exception) {
                return null;
            }
            StreamReader reader = new StreamReader(stream);
            string input = reader.ReadToEnd();
            reader.Close();
            // This is a zero-width split before headers such as "[EGLL_SID_000]". "[EGLL_SIDS]"
            // and "[EGLL_STARS]" have no digit suffix, so they do not match and stay inside the
            // neighbouring chunk. Chunks without any point line are skipped below.
            Regex procSplitter = new Regex("(?=\\[\\w{3,4}_\\w{3,4}_\\d{3}\\])");
            Regex pointMatcher = new Regex("Name=\\[(.+)\\]\\sLat=\\[([-\\d\\.]+)\\]\\sLon=\\[([-\\d\\.]+)\\]");
            Regex rnwMatcher = new Regex("(?<=RNW=)[\\d\\w]+");
            // Id is only found when it is followed by CRLF, the line ending that ToString writes.
            Regex idMatcher = new Regex("(?<=Id=).+(?=\\r\\n)", RegexOptions.Multiline);
            string[] procs = procSplitter.Split(input);
            List<Airport> result = new List<Airport>();
            foreach (string proc in procs) {
                MatchCollection points = pointMatcher.Matches(proc);
                if (points.Count > 0) {
                    string currentIcao, currentProcType;

                    // A '_' at index 4 means a three-letter code: "[ABC_SID_000]" gives "ABC" and
                    // type "SID_". "[EGLL_STAR_002]" gives "EGLL" and "STAR".
                    if (proc[4] == '_')
                    {
                        currentIcao = proc.Substring(1, 3);
                        currentProcType = proc.Substring(5, 4);
                    }
                    else
                    {
                        currentIcao = proc.Substring(1, 4);
                        currentProcType = proc.Substring(6, 4);
                    }

                    // Only consecutive chunks with the same code share one Airport. If the same
                    // code appears again later in the file, it gets a second entry.
                    int lastIndex = result.Count - 1;
                    if (lastIndex == -1 || result[lastIndex].icao != currentIcao)
                    {
                        Airport temp = new Airport();
                        temp.icao = currentIcao;
                        if (currentIcao == name)
                        {
                            currentAirport = temp;
                        }
                        lastIndex++;
                        result.Add(temp);
                    }

                    Procedure currentProc = new Procedure();
                    foreach (Match point in points)
                    {
                        currentProc.addPoint(point.Groups[1].ToString(), point.Groups[2].ToString(), point.Groups[3].ToString());
                    }
                    currentProc.Id = idMatcher.Match(proc).ToString();
                    currentProc.Rnw = rnwMatcher.Match(proc).ToString();

                    // Chunks with any other type are parsed but not added to the airport.
                    switch (currentProcType)
                    {
                        case "SID_":
                            result[lastIndex].SIDs.Add(currentProc);
                            break;
                        case "STAR":
                            result[lastIndex].STARs.Add(currentProc);
                            break;

                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Overwrites the whole regional file with every airport in the list. If name is shorter
        /// than two characters, nothing is written.
        /// </summary>
        public static void save(string name, string path, List<Airport> airports)
        {
            if (name.Length < 2)
            {
                return;
            }
            FileStream stream = new FileStream(path + "KLN_sid_star_" + name.Substring(0, 2) + ".dat", FileMode.Create, FileAccess.Write);
            StreamWriter writer = new StreamWriter(stream);
            foreach(Airport airport in airports)
            {
                writer.Write(airport.ToString());
            }
            writer.Flush();
            writer.Close();
        }

        /// <summary>
        /// Writes a single airport to the given file in the same format as save.
        /// </summary>
        public static void export(string name, Airport airport) {
            FileStream stream = new FileStream(name, FileMode.Create, FileAccess.Write);
            StreamWriter writer = new StreamWriter(stream);
            writer.Write(airport.ToString());
            writer.Flush();
            writer.Close();
        }

        /// <summary>
        /// Reads one airport from a file written by export. Returns null if the file cannot be
        /// opened.
        /// </summary>
        public static Airport import(string fileName) {
            FileStream stream;
            try
            {
                stream = new FileStream(fileName, FileMode.Open, FileAccess.Read);
            }
            catch (Exception)
            {
                return null;
            }
            Airport result = new Airport();
            StreamReader reader = new StreamReader(stream);
            string input = reader.ReadToEnd();
            reader.Close();
            Regex procSplitter = new Regex("(?=\\[\\w{3,4}_\\w{3,4}_\\d{3}\\])");
            Regex pointMatcher = new Regex("Name=\\[(.+)\\]\\sLat=\\[([-\\d\\.]+)\\]\\sLon=\\[([-\\d\\.]+)");
            Regex rnwMatcher = new Regex("(?<=RNW=)[\\d\\w]+");
            Regex idMatcher = new Regex("(?<=Id=).+(?=\\r\\n)", RegexOptions.Multiline);
            string[] procs = procSplitter.Split(input);
            // procs[0] is the text before the first procedure header, the "[XXXX_SIDS]" section,
            // so the code is taken from it using the same three- or four-letter test.
            result.icao = procs[0][4] == '_' ? procs[0].Substring(1, 3) : procs[0].Substring(1, 4);
            foreach (string proc in procs)
            {
                MatchCollection points = pointMatcher.Matches(proc);
                if (points.Count > 0)
                {
                    string currentProcType;

                    if (proc[4] == '_')
                    {
                        // Stops at the first procedure that belongs to another airport and returns
                        // what has been collected so far.
                        if(result.icao != proc.Substring(1, 3))
                        {
                            return result;
                        }
                        currentProcType = proc.Substring(5, 4);
                    }
                    else
                    {
                        if (result.icao != proc.Substring(1, 4))
                        {
                            return result;
                        }
                        currentProcType = proc.Substring(6, 4);
                    }

                    Procedure currentProc = new Procedure();
                    foreach (Match point in points)
                    {
                        currentProc.addPoint(point.Groups[1].ToString(), point.Groups[2].ToString(), point.Groups[3].ToString());
                    }
                    currentProc.Id = idMatcher.Match(proc).ToString();
                    currentProc.Rnw = rnwMatcher.Match(proc).ToString();

                    switch (currentProcType)
                    {
                        case "SID_":
                            result.SIDs.Add(currentProc);
                            break;
                        case "STAR":
                            result.STARs.Add(currentProc);
                            break;

                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Returns the raw regional file text. Unlike the other readers, an exception from opening
        /// the file reaches the caller.
        /// </summary>
        public static void load(string name, string path, out string result)
        {
            result = null;
            if (name.Length < 2)
            {
                return;
            }
            FileStream stream = new FileStream(path + "KLN_sid_star_" + name.Substring(0, 2) + ".dat", FileMode.Open, FileAccess.Read);
            StreamReader reader = new StreamReader(stream);
            result = reader.ReadToEnd();
            reader.Close();
        }
    }

    /// <summary>
    /// Holds one airport's code and its SID and STAR lists. BindingList raises change notifications
    /// when the lists are edited.
    /// </summary>
    public class Airport {
        public string icao;
        public BindingList<Procedure> SIDs;
        public BindingList<Procedure> STARs; 

        public Airport() {
            SIDs = new BindingList<Procedure>();
            STARs = new BindingList<Procedure>();
        }
        public Airport(string icao)
        {
            this.icao = icao;
            SIDs = new BindingList<Procedure>();
            STARs = new BindingList<Procedure>();
        }

        /// <summary>
        /// For example, "[EGLL_SIDS]", "Count=1", "[EGLL_SID_000]", "Id=...", "RNW=...", then
        /// "Point00=Name=[X] Lat=[51.000000] Lon=[-0.500000]". Every line ends with CRLF.
        /// </summary>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();

            sb.AppendFormat("[{0}_SIDS]\r\nCount={1}\r\n", icao, SIDs.Count);
            int i = 0, n;
            foreach (Procedure proc in SIDs)
            {
                // The index restarts at 000 in each list and is padded to three digits, the width
                // that the loaders' header pattern expects.
                sb.AppendFormat("[{0}_SID_{1:D3}]\r\n",icao,i++);
                sb.Append("Id=" + proc.Id + "\r\n");
                sb.Append("RNW=" + proc.Rnw + "\r\n");
                n = 0;
                foreach(Point p in proc.Points)
                {
                    // Coordinates are written with six decimals, and the point index is padded to
                    // two digits.
                    sb.AppendFormat("Point{0:D2}=Name=[{1}] Lat=[{2:F6}] Lon=[{3:F6}]\r\n",n++,p.Name, p.Lat, p.Lon);
                }
            }
            sb.AppendFormat("[{0}_STARS]\r\nCount={1}\r\n", icao, STARs.Count);
            i = 0;
            foreach (Procedure proc in STARs)
            {
                sb.AppendFormat("[{0}_STAR_{1:D3}]\r\n", icao, i++);
                sb.Append("Id=" + proc.Id + "\r\n");
                n = 0;
                foreach (Point p in proc.Points)
                {
                    sb.AppendFormat("Point{0:D2}=Name=[{1}] Lat=[{2:F6}] Lon=[{3:F6}]\r\n", n++, p.Name, p.Lat, p.Lon);
                }
                // The runway is written after the waypoints for STARs but before them for SIDs;
                // loadByLines depends on this order.
                sb.Append("RNW=" + proc.Rnw + "\r\n");
            }
            return sb.ToString();
        }
    }
}
