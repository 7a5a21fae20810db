// Stands in for MyFITS.AstraCarta, the wrapper around the AstraCarta Gaia DR3 query tool (a Python program): asks the
// Gaia DR3 TAP service at Server, with python3's urllib, for the brightest stars of the field (an ADQL cone query) and
// returns the VOTable it answers, or a "Fatal error" text when the service cannot be reached.
using System;
using System.Collections;
using System.Globalization;
using System.Diagnostics;

namespace MyFITS
{
    public static class AstraCarta
    {
        /// <summary>The TAP service queried (its root, without "/sync").</summary>
        public static string Server = "https://gaia.aip.de/tap";

        /// <summary>Catalogue query for a field centred on ra, dec (deg) of width x height pixels at scale arcsec/pixel;
        /// extra holds further tool options, of which "-nquery N" (how many stars, brightest first) is used.</summary>
        public static string Query(double ra, double dec, double scale, int width, int height, ArrayList extra)
        {
            var inv = CultureInfo.InvariantCulture;
            int top = 500;
            if (extra != null)
                for (int i = 0; i + 1 < extra.Count; i++)
                    if (Convert.ToString(extra[i], inv) == "-nquery") top = Convert.ToInt32(extra[i + 1], inv);
            // The circle holds the whole field, corners included.
            double radius = scale * Math.Sqrt((double)width * width + (double)height * height) / 2 / 3600;
            string adql = string.Format(inv, "SELECT TOP {0} ra, dec, phot_g_mean_mag FROM gaiadr3.gaia_source " +
                "WHERE 1=CONTAINS(POINT('ICRS',ra,dec),CIRCLE('ICRS',{1},{2},{3})) ORDER BY phot_g_mean_mag", top, ra, dec, radius);
            string url = Server.TrimEnd('/') + "/sync?REQUEST=doQuery&LANG=ADQL&FORMAT=votable&QUERY=" + Uri.EscapeDataString(adql);
            // python3 fetches it, not Mono's WebClient: waited on here from the program's window thread, WebClient takes its
            // answer in on a pool thread, and on one that made a window (as the clock-change check's did, until its timer put the context back) posts it on
            // to the window thread, which waits here: the query then failed after WebClient's 100 s time-out.
            try
            {
                var psi = new ProcessStartInfo("python3", "-c \"import sys, urllib.request; sys.stdout.buffer.write(urllib.request.urlopen(sys.argv[1], timeout=100).read())\" \"" + url + "\"")
                { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, CreateNoWindow = true };
                using (var p = Process.Start(psi))
                {
                    string output = p.StandardOutput.ReadToEnd(), error = p.StandardError.ReadToEnd();
                    p.WaitForExit();
                    return p.ExitCode == 0 ? output : "Fatal error: " + error;
                }
            }
            catch (Exception ex) { return "Fatal error: " + ex.Message; }
        }
    }
}
