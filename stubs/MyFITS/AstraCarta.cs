// Stands in for MyFITS.AstraCarta, the wrapper around the AstraCarta Gaia DR3 query tool (a Python program): runs it
// when it is installed and returns what it prints, or a "Fatal error" text when it cannot run.
using System;
using System.Collections;
using System.Globalization;
using System.Linq;

namespace MyFITS
{
    public static class AstraCarta
    {
        /// <summary>Catalogue query for a field centred on ra, dec (deg) of width x height pixels at scale arcsec/pixel; extra holds further tool options.</summary>
        public static string Query(double ra, double dec, double scale, int width, int height, ArrayList extra)
        {
            var inv = CultureInfo.InvariantCulture;
            string args = string.Format(inv, "-m astracarta -ra {0} -dec {1} -scale {2} -pixwidth {3} -pixheight {4}", ra, dec, scale, width, height);
            if (extra != null) args += " " + string.Join(" ", extra.Cast<object>().Select(o => Convert.ToString(o, inv)));
            try
            {
                var psi = new System.Diagnostics.ProcessStartInfo("python3", args)
                { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true, CreateNoWindow = true };
                using (var p = System.Diagnostics.Process.Start(psi))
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
