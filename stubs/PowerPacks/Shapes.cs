// Stand-in for Visual Basic Power Packs: a ShapeContainer control that draws the line shapes put
// in it. Only the members that 004_BusinessMail calls.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Microsoft.VisualBasic.PowerPacks
{
    public abstract class Shape
    {
        internal ShapeContainer Container;
        public string Name { get; set; }
        public AnchorStyles Anchor { get; set; } = AnchorStyles.Top | AnchorStyles.Left;
        internal abstract void Draw(Graphics g);
        protected void Changed() { Container?.Invalidate(); }
    }

    public class LineShape : Shape
    {
        int x1, x2, y1, y2;
        Color borderColor = SystemColors.WindowText;
        public int X1 { get { return x1; } set { x1 = value; Changed(); } }
        public int X2 { get { return x2; } set { x2 = value; Changed(); } }
        public int Y1 { get { return y1; } set { y1 = value; Changed(); } }
        public int Y2 { get { return y2; } set { y2 = value; Changed(); } }
        public Color BorderColor { get { return borderColor; } set { borderColor = value; Changed(); } }

        internal override void Draw(Graphics g)
        {
            using (var pen = new Pen(borderColor)) g.DrawLine(pen, x1, y1, x2, y2);
        }
    }

    public class ShapeCollection : List<Shape>
    {
        readonly ShapeContainer owner;
        internal ShapeCollection(ShapeContainer owner) { this.owner = owner; }
        public new void AddRange(IEnumerable<Shape> shapes)
        {
            foreach (var s in shapes) { s.Container = owner; Add(s); }
            owner.Invalidate();
        }
    }

    public class ShapeContainer : UserControl
    {
        public ShapeContainer()
        {
            Shapes = new ShapeCollection(this);
            SetStyle(ControlStyles.SupportsTransparentBackColor | ControlStyles.ResizeRedraw, true);
            BackColor = Color.Transparent;
        }

        public ShapeCollection Shapes { get; }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            foreach (var s in Shapes) s.Draw(e.Graphics);
        }
    }
}
