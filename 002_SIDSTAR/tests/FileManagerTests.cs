/*
 * Round-trips sample airports through FileManager in a copied data folder: save then load, export
 * then import, and load of a file that is not there. Sample builds one fixed airport and Describe
 * flattens an airport into a single string, so each test compares text rather than objects.
 */
using System;
using System.IO;
using System.Linq;
using SID_STAR;
using Xunit;

/// <summary>
/// The file rules the jobs rest on: the layout that save writes and load reads, export and
/// import, and what a missing file gives.
/// </summary>
public class FileManagerTests
{
    /// <summary>
    /// This is a field initializer, and xUnit builds a new instance of the class for each test, so
    /// every test works on its own copy.
    /// </summary>
    readonly string folder = Ui.CopyOfFs2004() + "/";

    static Airport Sample(string icao)
    {
        Airport airport = new Airport(icao);
        airport.SIDs.Add(new Procedure("SID1A", "29"));
        // The seven-decimal latitude shows that storing keeps six places, rounded, so 52.1234565
        // comes back as 52.123457.
        airport.SIDs[0].addPoint("ONE", "52.1234565", "-0.5");
        airport.SIDs[0].addPoint("TWO", "52.2", "20.25");
        airport.STARs.Add(new Procedure("STAR1B", "11"));
        // A negative latitude and a longitude just under 180 with six decimals test sign and
        // range.
        airport.STARs[0].addPoint("THREE", "-1.5", "179.999999");
        return airport;
    }

    static string Describe(Airport airport)
    {
        // The default double ToString is used, so -0.5 reads as -0.5 here while the file holds
        // -0.500000.
        return airport.icao + ": " + string.Join(" | ", airport.SIDs.Concat(airport.STARs).Select(p => p.Id + " " + p.Rnw + " " +
            string.Join(" ", p.Points.Select(pt => pt.Name + "(" + pt.Lat + "," + pt.Lon + ")"))));
    }

    [Fact]
    public void Save_then_load_keeps_procedures_runways_and_points_with_the_STAR_runway_after_its_points()
    {
        FileManager.save("LKPR", folder, new[] { Sample("LKPR"), Sample("LKTB") }.ToList());
        // Both airports land in KLN_sid_star_LK.dat, named after the first two letters of the
        // code. Inside a STAR section, RNW comes after the point lines.
        Assert.Contains("[LKPR_STAR_000]\r\nId=STAR1B\r\nPoint00=Name=[THREE] Lat=[-1.500000] Lon=[179.999999]\r\nRNW=11\r\n",
            File.ReadAllText(folder + "KLN_sid_star_LK.dat"));
        Airport loaded;
        // load returns every airport in the file in saved order and hands back the requested one,
        // as the same instance, through the out parameter.
        var airports = FileManager.load("LKTB", folder, out loaded);
        Assert.Equal(new[] { "LKPR", "LKTB" }, airports.Select(a => a.icao));
        Assert.Same(airports[1], loaded);
        Assert.Equal("LKTB: SID1A 29 ONE(52.123457,-0.5) TWO(52.2,20.25) | STAR1B 11 THREE(-1.5,179.999999)", Describe(loaded));
    }

    [Fact]
    public void Export_then_import_gives_the_airport_back_and_import_stops_at_a_second_airport()
    {
        // export rounds to six places as save does, so the expected text uses the rounded value.
        string expected = Describe(Sample("LKPR")).Replace("52.1234565", "52.123457");
        FileManager.export(folder + "one.apt", Sample("LKPR"));
        Assert.Equal(expected, Describe(FileManager.import(folder + "one.apt")));
        // Two airports written back to back: import returns only the first and ignores the second.
        File.WriteAllText(folder + "two.apt", Sample("LKPR").ToString() + Sample("LKTB").ToString());
        Assert.Equal(expected, Describe(FileManager.import(folder + "two.apt")));
    }

    [Fact]
    public void Load_of_a_missing_file_gives_null()
    {
        Airport airport;
        // The fresh folder has no LK file, so load returns null and also sets the out value to
        // null.
        Assert.Null(FileManager.load("LKPR", folder, out airport));
        Assert.Null(airport);
    }
}
