// Stands in for the ImageViewer library's ScrollableImageViewer control, which no registry serves.
// Shows an image at full size with scroll bars, or scaled to fit the control when ShowFullImage is set.
using System.Drawing;
using System.Windows.Forms;

namespace ImageViewer
{
    public class ScrollableImageViewer : UserControl
    {
        readonly PictureBox box = new PictureBox { Location = Point.Empty, SizeMode = PictureBoxSizeMode.AutoSize };
        bool showFullImage;

        public ScrollableImageViewer()
        {
            AutoScroll = true;
            Controls.Add(box);
        }

        /// <summary>The image shown.</summary>
        public Image Picture
        {
            get => box.Image;
            set => box.Image = value;
        }

        /// <summary>True: the whole image is scaled into the control; False: full size with scroll bars.</summary>
        public bool ShowFullImage
        {
            get => showFullImage;
            set
            {
                showFullImage = value;
                box.Dock = value ? DockStyle.Fill : DockStyle.None;
                box.SizeMode = value ? PictureBoxSizeMode.Zoom : PictureBoxSizeMode.AutoSize;
            }
        }
    }
}
