// Stands in for the AAVSO Variable Star Plotter (app.aavso.org/vsp) on this machine: the chart API
// (/vsp/api/chart/?star=..&fov=..&format=xml and /vsp/api/chart/<chartid>/?format=xml) and the chart
// picture (/vsp/chart/<chartid>.png), answered from the target and sequence files beside it. A chart id
// names its target and field (X<target number>F<fov arcmin>), so it stays valid between runs.
// Start: mono VSP.exe [port]; the program reaches it through its AAVSOvspServer setting.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Xml.Linq;

namespace VSP
{
    public class Target { public string Name, AUID; public double RA, Dec; }
    public class SequenceStar { public string AUID, Label; public double RA, Dec; public string[][] Bands; }

    public class VspService
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        readonly List<Target> targets = new List<Target>();
        readonly List<SequenceStar> sequence = new List<SequenceStar>();
        HttpListener listener;

        public VspService(string folder)
        {
            foreach (var f in Rows(Path.Combine(folder, "vsp-targets.csv")))
                targets.Add(new Target { Name = f[0], AUID = f[1], RA = D(f[2]), Dec = D(f[3]) });
            foreach (var f in Rows(Path.Combine(folder, "vsp-sequences.csv")))
                sequence.Add(new SequenceStar { AUID = f[0], RA = D(f[1]), Dec = D(f[2]), Label = f[3], Bands = f[4].Split('|').Select(b => b.Split(',')).ToArray() });
        }

        static IEnumerable<string[]> Rows(string file) =>
            File.ReadAllLines(file).Where(l => l.Trim() != "" && !l.StartsWith("#")).Select(l => l.Split(';'));
        static double D(string s) => double.Parse(s, Inv);
        static string Key(string s) => string.Join(" ", (s ?? "").ToUpperInvariant().Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries));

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
            byte[] body; string type = "text/xml; charset=utf-8"; int status = 200;
            try
            {
                string path = ctx.Request.Url.AbsolutePath;
                if (path.StartsWith("/vsp/chart/") && path.EndsWith(".png"))
                {
                    body = ChartPng(path.Substring(11, path.Length - 15));
                    type = "image/png";
                }
                else if (path.StartsWith("/vsp/api/chart"))
                {
                    string id = path.Substring(14).Trim('/');
                    body = Encoding.UTF8.GetBytes(id == "" ? ChartXml(ctx.Request.QueryString["star"], ctx.Request.QueryString["fov"]) : ChartXml(id));
                }
                else throw new KeyNotFoundException("Not found");
            }
            catch (Exception ex)
            {
                status = 400;
                body = Encoding.UTF8.GetBytes(new XElement("root", new XElement("errors", new XElement("list-item", ex.Message))).ToString());
            }
            ctx.Response.StatusCode = status;
            ctx.Response.ContentType = type;
            ctx.Response.OutputStream.Write(body, 0, body.Length);
            ctx.Response.Close();
        }

        /// <summary>A new chart of star over fov arcmin; an unknown star is refused as VSP refuses it.</summary>
        public string ChartXml(string star, string fov)
        {
            int i = targets.FindIndex(t => Key(t.Name) == Key(star) || Key(t.AUID) == Key(star));
            if (i < 0) throw new KeyNotFoundException("Star not found: " + star);
            double f = fov == null ? 60 : D(fov);
            return ChartXml("X" + (i + 1).ToString("000") + "F" + Math.Round(f).ToString(Inv));
        }

        /// <summary>The chart of a chart id made by ChartXml: its target and the sequence stars in its field.</summary>
        public string ChartXml(string chartId)
        {
            Target t; double fov; Decode(chartId, out t, out fov);
            var root = new XElement("root", new XElement("chartid", chartId), new XElement("auid", t.AUID), new XElement("star", t.Name),
                new XElement("fov", fov.ToString(Inv)), new XElement("maglimit", "22.0"),
                new XElement("ra", Sexagesimal(t.RA / 15, false)), new XElement("dec", Sexagesimal(t.Dec, true)));
            root.Add(new XElement("photometry", InField(t, fov).Select(s => new XElement("list-item",
                new XElement("auid", s.AUID), new XElement("ra", Sexagesimal(s.RA / 15, false)), new XElement("dec", Sexagesimal(s.Dec, true)),
                new XElement("label", s.Label),
                new XElement("bands", s.Bands.Select(b => new XElement("list-item", new XElement("band", b[0]), new XElement("mag", b[1]), new XElement("error", b[2]))))))));
            return root.ToString();
        }

        /// <summary>The chart drawn north up, east left: the target as a cross, sequence stars as dots sized by V with their labels.</summary>
        public byte[] ChartPng(string chartId)
        {
            Target t; double fov; Decode(chartId, out t, out fov);
            const int size = 600;
            using (var bmp = new Bitmap(size, size))
            using (var g = Graphics.FromImage(bmp))
            using (var font = new Font(FontFamily.GenericSansSerif, 10))
            {
                g.Clear(Color.White);
                double scale = size / (fov / 60.0);
                Func<double, double, PointF> xy = (ra, dec) => new PointF(
                    (float)(size / 2 - (ra - t.RA) * Math.Cos(t.Dec * Math.PI / 180) * scale), (float)(size / 2 - (dec - t.Dec) * scale));
                var c = xy(t.RA, t.Dec);
                g.DrawLine(Pens.Red, c.X - 12, c.Y, c.X + 12, c.Y);
                g.DrawLine(Pens.Red, c.X, c.Y - 12, c.X, c.Y + 12);
                foreach (var s in InField(t, fov))
                {
                    var p = xy(s.RA, s.Dec);
                    var v = s.Bands.FirstOrDefault(b => b[0] == "V");
                    float r = v == null ? 2 : (float)Math.Max(2, 10 - D(v[1]) / 2);
                    g.FillEllipse(Brushes.Black, p.X - r, p.Y - r, 2 * r, 2 * r);
                    g.DrawString(s.Label, font, Brushes.Black, p.X + r + 2, p.Y - r);
                }
                g.DrawString(t.Name + "  " + chartId, font, Brushes.Black, 4, 4);
                using (var ms = new MemoryStream()) { bmp.Save(ms, ImageFormat.Png); return ms.ToArray(); }
            }
        }

        void Decode(string chartId, out Target t, out double fov)
        {
            int f = chartId.IndexOf('F');
            int i;
            if (!chartId.StartsWith("X") || f < 2 || !int.TryParse(chartId.Substring(1, f - 1), out i) || i < 1 || i > targets.Count)
                throw new KeyNotFoundException("Chart not found: " + chartId);
            t = targets[i - 1];
            fov = D(chartId.Substring(f + 1));
        }

        IEnumerable<SequenceStar> InField(Target t, double fovArcmin)
        {
            double half = fovArcmin / 120.0;
            return sequence.Where(s => Math.Abs(s.Dec - t.Dec) <= half && Math.Abs((s.RA - t.RA) * Math.Cos(t.Dec * Math.PI / 180)) <= half);
        }

        static string Sexagesimal(double v, bool signed)
        {
            string sign = v < 0 ? "-" : (signed ? "+" : "");
            v = Math.Abs(v);
            int h = (int)v; double m = (v - h) * 60; int mi = (int)m; double s = (m - mi) * 60;
            if (Math.Round(s, 2) >= 60) { s = 0; mi++; }
            if (mi >= 60) { mi = 0; h++; }
            return sign + h.ToString("00") + ":" + mi.ToString("00") + ":" + s.ToString(signed ? "00.0" : "00.00", Inv);
        }
    }

    public static class Program
    {
        public static void Main(string[] args)
        {
            string port = args.Length > 0 ? args[0] : "8082";
            var service = new VspService(AppDomain.CurrentDomain.BaseDirectory);
            service.Start("http://localhost:" + port + "/");
            Console.WriteLine("VSP stand-in listening on http://localhost:" + port + "/ (Enter to stop)");
            Console.ReadLine();
            service.Stop();
        }
    }
}
