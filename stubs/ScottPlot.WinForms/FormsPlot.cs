// Stands in for the ScottPlot.WinForms control (ScottPlot.WinForms.FormsPlot), which no registry serves for
// ScottPlot 5. Holds a ScottPlot 5 Plot (served ScottPlot package) and paints it, rendered by SkiaSharp at the
// control's size, whenever the control is drawn (Refresh, resize).
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace ScottPlot.WinForms
{
    public class FormsPlot : UserControl
    {
        /// <summary>The plot shown by this control.</summary>
        public Plot Plot { get; } = new Plot();

        public FormsPlot()
        {
            DoubleBuffered = true;
            ResizeRedraw = true;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (Width < 1 || Height < 1) return;
            byte[] png = Plot.GetImage(Width, Height).GetImageBytes(ImageFormat.Png);
            using (var ms = new MemoryStream(png))
            using (var bmp = new Bitmap(ms))
                e.Graphics.DrawImageUnscaled(bmp, 0, 0);
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) Plot.Dispose();
            base.Dispose(disposing);
        }
    }
}
