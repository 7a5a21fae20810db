// Stands in for the AAVSO VSX web service (vsx.aavso.org/index.php) on this machine: the views
// api.object, api.list, query.votable, results.get (format t1) and api.calib (APASS DR10), answered
// from the small catalogue files beside it. Start: mono VSX.exe [port]; the program reaches it through
// its AAVSOvsxServer setting (http://localhost:port).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Linq;

namespace VSX
{
    public class VsxStar
    {
        public string Name, AUID, OID, VariabilityType, Period, Epoch, MaxMag, MinMag, SpectralType, Category, Constellation;
        public double RA, Dec;
    }

    public class ApassStar
    {
        public string Name, Filters;
        public double RA, Dec;
    }

    public class VsxService
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        readonly List<VsxStar> stars = new List<VsxStar>();
        readonly List<ApassStar> apass = new List<ApassStar>();
        HttpListener listener;

        public VsxService(string folder)
        {
            foreach (var f in Rows(Path.Combine(folder, "vsx-catalogue.csv")))
                stars.Add(new VsxStar
                {
                    Name = f[0], AUID = f[1], OID = f[2], RA = D(f[3]), Dec = D(f[4]), VariabilityType = f[5], Period = f[6], Epoch = f[7],
                    MaxMag = f[8], MinMag = f[9], SpectralType = f[10], Category = f[11], Constellation = f[12]
                });
            foreach (var f in Rows(Path.Combine(folder, "apass-dr10.csv")))
                apass.Add(new ApassStar { Name = f[0], RA = D(f[1]), Dec = D(f[2]), Filters = f[3] });
        }

        static IEnumerable<string[]> Rows(string file) =>
            File.ReadAllLines(file).Where(l => l.Trim() != "" && !l.StartsWith("#")).Select(l => l.Split(';'));

        static double D(string s) => double.Parse(s, Inv);
        static string F(double d) => d.ToString("0.#####", Inv);
        static string Key(string name) => string.Join(" ", (name ?? "").ToUpperInvariant().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries));

        /// <summary>The star whose name or AUID is ident (case and spacing aside), else null.</summary>
        public VsxStar Find(string ident) =>
            stars.FirstOrDefault(s => Key(s.Name) == Key(ident) || (s.AUID != "" && Key(s.AUID) == Key(ident)));

        public void Start(string prefix)
        {
            listener = new HttpListener();
            listener.Prefixes.Add(prefix.EndsWith("/") ? prefix : prefix + "/");
            listener.Start();
            listener.BeginGetContext(OnRequest, null);
        }

        public void Stop() { listener?.Stop(); listener?.Close(); }

        void OnRequest(IAsyncResult ar)
        {
            HttpListenerContext ctx;
            try { ctx = listener.EndGetContext(ar); } catch { return; }
            listener.BeginGetContext(OnRequest, null);
            int status = 200; string body;
            try { body = Answer(ctx.Request.QueryString, ref status); }
            catch (Exception ex) { status = 400; body = ex.Message; }
            var bytes = Encoding.UTF8.GetBytes(body);
            ctx.Response.StatusCode = status;
            ctx.Response.ContentType = "text/xml; charset=utf-8";
            ctx.Response.OutputStream.Write(bytes, 0, bytes.Length);
            ctx.Response.Close();
        }

        public string Answer(System.Collections.Specialized.NameValueCollection q, ref int status)
        {
            switch (q["view"])
            {
                case "api.object":
                    {
                        var s = Find(q["ident"]);
                        return s == null ? "<VSXObject/>" : ObjectXml(s).ToString();
                    }
                case "api.list":
                    {
                        double tomag = q["tomag"] == null ? double.MaxValue : D(q["tomag"]);
                        var inBox = stars.Where(s => InBox(s.RA, s.Dec, q) && LeadingNumber(s.MaxMag) <= tomag);
                        return new XElement("VSXObjects", inBox.Select(ObjectXml)).ToString();
                    }
                case "query.votable":
                    {
                        var s = Find(q["ident"]);
                        var sb = new StringBuilder("<?xml version=\"1.0\"?><VOTABLE version=\"1.0\"><RESOURCE>");
                        if (s != null)
                        {
                            string[] fields = { "auid", "name", "const", "radec2000", "varType", "maxMag", "minMag", "period" };
                            sb.Append("<TABLE>");
                            foreach (var f in fields) sb.Append("<FIELD id=\"" + f + "\" datatype=\"char\" name=\"" + f + "\"/>");
                            sb.Append("<DATA><TABLEDATA><TR>");
                            foreach (var v in new[] { s.AUID, s.Name, s.Constellation, F(s.RA) + "," + F(s.Dec), s.VariabilityType, s.MaxMag, s.MinMag, s.Period })
                                sb.Append("<TD>" + System.Security.SecurityElement.Escape(v) + "</TD>");
                            sb.Append("</TR></TABLEDATA></DATA></TABLE>");
                        }
                        return sb.Append("</RESOURCE></VOTABLE>").ToString();
                    }
                case "results.get":
                    {
                        var s = Find(q["ident"]);
                        var table = new XElement("TABLE");
                        if (s != null)
                            table.Add(new XElement("TR", new XElement("TD", s.OID), new XElement("TD", s.Name), new XElement("TD", s.Constellation),
                                new XElement("TD", F(s.RA) + " " + F(s.Dec)), new XElement("TD", s.VariabilityType), new XElement("TD", s.MaxMag + " - " + s.MinMag)));
                        return new XElement("HTML", new XElement("BODY", table)).ToString();
                    }
                case "api.calib":
                    {
                        double tomag = q["tomag"] == null ? double.MaxValue : D(q["tomag"]);
                        int limit = q["limit"] == null ? int.MaxValue : int.Parse(q["limit"], Inv);
                        var found = apass.Where(a => InBox(a.RA, a.Dec, q) && VMag(a) <= tomag).Take(limit);
                        return new XElement("APASS", found.Select(a => new XElement("Object",
                            new XElement("Name", a.Name), new XElement("RA_J2000", F(a.RA)), new XElement("DEC_J2000", F(a.Dec)),
                            new XElement("filters", a.Filters.Split('|').Select(x => new XElement("filter", x)))))).ToString();
                    }
                default:
                    status = 404;
                    return "unknown view";
            }
        }

        static double VMag(ApassStar a)
        {
            var v = a.Filters.Split('|').Select(x => x.Split(',')).FirstOrDefault(x => x[0] == "V");
            return v == null ? 0 : D(v[1]);
        }

        static double LeadingNumber(string mag)
        {
            double d;
            var first = (mag ?? "").Split(' ', ':')[0];
            return double.TryParse(first, NumberStyles.Float, Inv, out d) ? d : 0;
        }

        /// <summary>Inside the fromra..tora, fromdec..todec box; an RA box whose from exceeds its to wraps past 0.</summary>
        static bool InBox(double ra, double dec, System.Collections.Specialized.NameValueCollection q)
        {
            double ra1 = D(q["fromra"]), ra2 = D(q["tora"]), de1 = D(q["fromdec"]), de2 = D(q["todec"]);
            bool inRa = ra1 <= ra2 ? ra >= ra1 && ra <= ra2 : ra >= ra1 || ra <= ra2;
            return inRa && dec >= Math.Min(de1, de2) && dec <= Math.Max(de1, de2);
        }

        static XElement ObjectXml(VsxStar s)
        {
            var x = new XElement("VSXObject", new XElement("Name", s.Name));
            if (s.AUID != "") x.Add(new XElement("AUID", s.AUID));
            x.Add(new XElement("RA2000", F(s.RA)), new XElement("Declination2000", F(s.Dec)), new XElement("VariabilityType", s.VariabilityType));
            if (s.Period != "") x.Add(new XElement("Period", s.Period));
            if (s.Epoch != "") x.Add(new XElement("Epoch", s.Epoch));
            x.Add(new XElement("MaxMag", s.MaxMag), new XElement("MinMag", s.MinMag));
            if (s.SpectralType != "") x.Add(new XElement("SpectralType", s.SpectralType));
            x.Add(new XElement("Category", s.Category), new XElement("OID", s.OID), new XElement("Constellation", s.Constellation));
            return x;
        }
    }

    public static class Program
    {
        public static void Main(string[] args)
        {
            string port = args.Length > 0 ? args[0] : "8081";
            var service = new VsxService(AppDomain.CurrentDomain.BaseDirectory);
            service.Start("http://localhost:" + port + "/");
            Console.WriteLine("VSX stand-in listening on http://localhost:" + port + "/ (Enter to stop)");
            Console.ReadLine();
            service.Stop();
        }
    }
}
