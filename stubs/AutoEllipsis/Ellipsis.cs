// Stands in for the AutoEllipsis library (AutoEllipsis.Ellipsis, EllipsisFormat, TextBoxEllipsis), which no registry serves.
// Shortens a text with "..." at its start, middle or end until it fits the width of a control in that control's font.
using System.Drawing;
using System.Windows.Forms;

namespace AutoEllipsis
{
    public enum EllipsisFormat { None = 0, End = 1, Start = 2, Middle = 3 }

    /// <summary>A text box whose Width and Font give the room a compacted text must fit.</summary>
    public class TextBoxEllipsis : TextBox
    {
    }

    public static class Ellipsis
    {
        public const string EllipsisChars = "...";

        /// <summary>Returns text unchanged when it fits ctrl's width (or format is None), else the longest
        /// text with "..." at the chosen place that fits.</summary>
        public static string Compact(string text, Control ctrl, EllipsisFormat format)
        {
            if (string.IsNullOrEmpty(text) || format == EllipsisFormat.None || Fits(text, ctrl)) return text;
            // Binary search for the largest number of characters kept.
            int lo = 0, hi = text.Length;
            while (lo < hi)
            {
                int mid = (lo + hi + 1) / 2;
                if (Fits(Cut(text, mid, format), ctrl)) lo = mid; else hi = mid - 1;
            }
            return Cut(text, lo, format);
        }

        static bool Fits(string s, Control ctrl) =>
            TextRenderer.MeasureText(s, ctrl.Font, new Size(int.MaxValue, int.MaxValue), TextFormatFlags.NoPrefix | TextFormatFlags.SingleLine).Width <= ctrl.Width;

        static string Cut(string text, int keep, EllipsisFormat format)
        {
            switch (format)
            {
                case EllipsisFormat.Start: return EllipsisChars + text.Substring(text.Length - keep);
                case EllipsisFormat.Middle:
                    int head = keep / 2;
                    return text.Substring(0, head) + EllipsisChars + text.Substring(text.Length - (keep - head));
                default: return text.Substring(0, keep) + EllipsisChars;
            }
        }
    }
}
