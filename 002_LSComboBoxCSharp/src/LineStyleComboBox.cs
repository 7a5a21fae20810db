/*
 * Paints each item of a WinForms combo box as a black, 2-pixel horizontal line in one of five dash
 * styles, chosen only by the item's index. The constructor turns on owner drawing and a
 * non-editable list, so the framework calls OnDrawItem for each item it shows.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace LSComboBoxCSharp
{
    public class LineStyleComboBox : ComboBox
    {
        public LineStyleComboBox()
        {
            // Without owner drawing, OnDrawItem is not used and items show as plain text.
            this.DrawMode = DrawMode.OwnerDrawVariable;
            this.DropDownStyle = ComboBoxStyle.DropDownList;
        }
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            // The line sits 10 pixels below the item's top and is inset 10 pixels at each end, so
            // bounds 0 to 120 give a line from 10 to 110.
            Point p1 = new Point(e.Bounds.Left + 10, e.Bounds.Y + 10);
            Point p2 = new Point(e.Bounds.Right - 10, e.Bounds.Y + 10);
            // The item objects are never read, and indices outside 0 to 4 get only the cleared
            // background.
            switch (e.Index)
            {
                case 0:
                    using (Pen p = new Pen(Color.Black, 2))
                    {
                        e.Graphics.DrawLine(p, p1, p2);
                    }
                    break;
                case 1:
                    using (Pen p = new Pen(Color.Black, 2))
                    {
                        p.DashStyle = DashStyle.Dot;
                        e.Graphics.DrawLine(p, p1, p2);
                    }
                    break;
                case 2:
                    using (Pen p = new Pen(Color.Black, 2))
                    {
                        p.DashStyle = DashStyle.Dash;
                        e.Graphics.DrawLine(p, p1, p2);
                    }
                    break;
                case 3:
                    using (Pen p = new Pen(Color.Black, 2))
                    {
                        p.DashStyle = DashStyle.DashDot;
                        e.Graphics.DrawLine(p, p1, p2);
                    }
                    break;
                case 4:
                    using (Pen p = new Pen(Color.Black, 2))
                    {
                        p.DashStyle = DashStyle.DashDotDot;
                        e.Graphics.DrawLine(p, p1, p2);
                    }
                    break;
            }
        }
    }
}
