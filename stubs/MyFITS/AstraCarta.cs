// Stands in for MyFITS.AstraCarta, the wrapper around the AstraCarta Gaia DR3 query tool: asks the Gaia DR3 TAP
// service at Server for the brightest stars of the field (an ADQL cone query) and returns the VOTable it answers,
// or a "Fatal error" text when the service cannot be reached.
using System;
using System.Collections;
using System.Globalization;
using System.Net;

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
            try
            {
                using (var web = new WebClient())
                    return web.DownloadString(Server.TrimEnd('/') + "/sync?REQUEST=doQuery&LANG=ADQL&FORMAT=votable&QUERY=" + Uri.EscapeDataString(adql));
            }
            catch (Exception ex) { return "Fatal error: " + ex.Message; }
        }
    }
}
