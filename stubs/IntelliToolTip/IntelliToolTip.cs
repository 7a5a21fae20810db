// Stands in for the InteractiveToolTip library (InteractiveToolTip.IntelliToolTip), which no registry serves.
// A tool tip shown on demand next to the mouse position over a picture box or chart, until Hide is called.
using System.Windows.Forms;

namespace InteractiveToolTip
{
    public class IntelliToolTip
    {
        readonly ToolTip tip = new ToolTip { UseAnimation = false, UseFading = false, ShowAlways = true };
        readonly bool debug;
        Control shownOn;

        public IntelliToolTip(bool debugFlag)
        {
            debug = debugFlag;
        }

        /// <summary>The ID card window that owns this tool tip.</summary>
        public Form ParentIDCardForm { get; set; }

        /// <summary>The observation window that owns this tool tip.</summary>
        public Form ParentObsWinForm { get; set; }

        public bool ToolTipIsVisible { get; private set; }

        /// <summary>Shows text near (x, y), given in client coordinates of picture (or of chart when picture is Nothing).</summary>
        public void Show(string text, int x, int y, Control picture, Control chart = null)
        {
            Control target = picture ?? chart;
            if (target == null) return;
            if (shownOn != null && shownOn != target) tip.Hide(shownOn);
            shownOn = target;
            tip.Show(text, target, x + 16, y + 16);
            ToolTipIsVisible = true;
            if (debug) System.Diagnostics.Debug.WriteLine($"IntelliToolTip.Show at {x},{y}");
        }

        public void Hide()
        {
            if (shownOn != null) tip.Hide(shownOn);
            ToolTipIsVisible = false;
        }
    }
}
