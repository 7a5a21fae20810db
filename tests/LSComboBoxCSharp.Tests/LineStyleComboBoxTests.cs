using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using LSComboBoxCSharp;
using Xunit;

public class LineStyleComboBoxTests
{
    class DrawableComboBox : LineStyleComboBox
    {
        public void Draw(DrawItemEventArgs e) { OnDrawItem(e); }
    }

    // Draws item `index` on a white 100 x 20 item and returns the row the sample line sits on,
    // as '#' for dark pixels and '.' for light ones.
    static string DrawnRow(int index)
    {
        using (var bmp = new Bitmap(100, 20))
        using (var g = Graphics.FromImage(bmp))
        using (var box = new DrawableComboBox())
        {
            box.Draw(new DrawItemEventArgs(g, SystemFonts.DefaultFont, new Rectangle(0, 0, 100, 20), index,
                DrawItemState.None, Color.Black, Color.White));
            return new string(Enumerable.Range(0, 100).Select(x => bmp.GetPixel(x, 10).GetBrightness() < 0.5f ? '#' : '.').ToArray());
        }
    }

    [Fact]
    public void EachIndexDrawsItsOwnDashPatternAndMinusOneOnlyTheBackground()
    {
        var rows = Enumerable.Range(0, 5).Select(DrawnRow).ToArray();
        Assert.Equal(5, rows.Distinct().Count());
        Assert.Equal(new string('#', 80), rows[0].Substring(10, 80));
        Assert.All(rows, r => Assert.Contains('.', r.Substring(0, 8)));
        Assert.Equal(new string('.', 100), DrawnRow(-1));
    }
}
