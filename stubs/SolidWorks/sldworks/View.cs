// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// A drawing view: the model origin at Origin on the sheet, drawn at Scale1:Scale2. It holds the
    /// model's edges (lines and arcs, model coordinates), its sketch (view coordinates), dimensions,
    /// annotations and blocks. The first view of a sheet is the sheet itself: at the sheet's origin
    /// and scale, outlined by the sheet.
    /// </summary>
    public partial class View
    {
        public string Name { get; set; }
        public Sheet Sheet { get; set; }
        public bool IsSheet { get; set; }
        public double[] Origin { get; set; } = { 0, 0 };
        public double Scale1 { get; set; } = 1;
        public double Scale2 { get; set; } = 1;
        public bool Lightweight { get; set; } = true;
        /// <summary>Edges as polylines: type (0 line, 1 arc), the arc's centre, start, end and axis, the points.</summary>
        public List<(int Type, double[] Geom, double[] Points)> Edges { get; } = new List<(int, double[], double[])>();
        /// <summary>Sketch lines, x1, y1, z1, x2, y2, z2.</summary>
        public List<double[]> SketchLines { get; } = new List<double[]>();
        public List<SketchPoint> SketchPoints { get; } = new List<SketchPoint>();
        public List<DisplayDimension> Dimensions { get; } = new List<DisplayDimension>();
        public List<Annotation> Annotations { get; } = new List<Annotation>();
        public List<SketchBlockInstance> Blocks { get; } = new List<SketchBlockInstance>();

        public double ScaleDecimal { get { return IsSheet ? Sheet.Scale1 / Sheet.Scale2 : Scale1 / Scale2; } }
        public dynamic ScaleRatio { get { return IsSheet ? new[] { Sheet.Scale1, Sheet.Scale2 } : new[] { Scale1, Scale2 }; } }
        public dynamic Position { get { return new[] { Origin[0], Origin[1] }; } }

        public string GetName2() { return Name; }

        /// <summary>Where a point of this view lies on the sheet.</summary>
        public double[] ToSheet(double x, double y) { return new[] { x * ScaleDecimal + Origin[0], y * ScaleDecimal + Origin[1] }; }

        /// <summary>xmin, ymin, xmax, ymax on the sheet: the sheet's bounds, or those of the view's edges and sketch lines.</summary>
        public dynamic GetOutline()
        {
            if (IsSheet) return new[] { 0, 0, Sheet.Width, Sheet.Height };
            List<double[]> points = new List<double[]>();
            foreach (double[] p in Edges.Select(e => e.Points).Concat(SketchLines))
                for (int i = 0; i < p.Length; i += 3) points.Add(ToSheet(p[i], p[i + 1]));
            if (points.Count == 0) points.Add(ToSheet(0, 0));
            return new[] { points.Min(p => p[0]), points.Min(p => p[1]), points.Max(p => p[0]), points.Max(p => p[1]) };
        }

        public object GetNextView()
        {
            int i = Sheet.Views.IndexOf(this) + 1;
            return i < Sheet.Views.Count ? Sheet.Views[i] : null;
        }

        public void SetLightweightToResolved() { Lightweight = false; }

        public int GetPolyLineCount5(short Flags, out int PointCount)
        {
            PointCount = Edges.Sum(e => e.Points.Length / 3);
            return Edges.Count;
        }

        /// <summary>Per edge: type, size of the arc data, the arc data, colour, style, font, weight, layer, layer override, point count, points.</summary>
        public dynamic GetPolylines5(short Flags)
        {
            List<double> data = new List<double>();
            foreach ((int Type, double[] Geom, double[] Points) e in Edges)
            {
                data.Add(e.Type);
                data.Add(e.Geom.Length);
                data.AddRange(e.Geom);
                data.AddRange(new double[6]);
                data.Add(e.Points.Length / 3);
                data.AddRange(e.Points);
            }
            return data.ToArray();
        }

        public int GetDisplayDimensionCount() { return Dimensions.Count; }
        public dynamic GetDisplayDimensions() { return Dimensions.Cast<object>().ToArray(); }
        public int GetAnnotationCount() { return Annotations.Count; }
        public dynamic GetAnnotations() { return Annotations.Cast<object>().ToArray(); }
        public int GetLineCount2(short CrossHatchOption) { return SketchLines.Count; }

        /// <summary>Per sketch line: colour, style, font, weight, layer, layer override, start, end.</summary>
        public dynamic GetLines4(short CrossHatchOption) { return SketchLines.SelectMany(l => new double[6].Concat(l)).ToArray(); }

        public void AddLine(double x1, double y1, double x2, double y2)
        {
            Edges.Add((0, new double[0], new[] { x1, y1, 0, x2, y2, 0 }));
        }

        /// <summary>An arc, angles in degrees anticlockwise, as points at most 10 degrees apart.</summary>
        public void AddArc(double cx, double cy, double r, double startAngle, double endAngle)
        {
            int n = (int)Math.Ceiling(Math.Abs(endAngle - startAngle) / 10) + 1;
            double[] points = new double[3 * n];
            for (int i = 0; i < n; i++)
            {
                double a = (startAngle + (endAngle - startAngle) * i / (n - 1)) * Math.PI / 180;
                points[3 * i] = cx + r * Math.Cos(a);
                points[3 * i + 1] = cy + r * Math.Sin(a);
            }
            Edges.Add((1, new[] { cx, cy, 0, points[0], points[1], 0, points[3 * n - 3], points[3 * n - 2], 0, 0, 0, 1 }, points));
        }

        /// <summary>A dimension between two model points: two extension lines and the dimension line, Offset to the left of the first to the second.</summary>
        public DisplayDimension AddDimension(double x1, double y1, double x2, double y2, double Offset)
        {
            double length = Math.Sqrt((x2 - x1) * (x2 - x1) + (y2 - y1) * (y2 - y1));
            double nx = -(y2 - y1) / length * Offset, ny = (x2 - x1) / length * Offset;
            DisplayDimension dimension = new DisplayDimension();
            foreach (double[] l in new[] { new[] { x1, y1, x1 + nx, y1 + ny }, new[] { x2, y2, x2 + nx, y2 + ny }, new[] { x1 + nx, y1 + ny, x2 + nx, y2 + ny } })
            {
                double[] a = ToSheet(l[0], l[1]), b = ToSheet(l[2], l[3]);
                dimension.Lines.Add(new[] { a[0], a[1], 0, b[0], b[1], 0 });
            }
            Dimensions.Add(dimension);
            return dimension;
        }

        /// <summary>An annotation of the view, its top left corner at (x, y) on the sheet, with its lines of text.</summary>
        public Annotation AddAnnotation(double x, double y, params string[] text)
        {
            Annotation annotation = new Annotation { Owner = this, Position = new[] { x, y, 0 }, Text = text };
            Annotations.Add(annotation);
            return annotation;
        }

        public TableAnnotation AddTable(double x, double y, params string[] rows) { return new TableAnnotation { Annotation = AddAnnotation(x, y, rows) }; }

        public SFSymbol AddSymbol(double x, double y, params string[] text) { return new SFSymbol { Annotation = AddAnnotation(x, y, text) }; }

        /// <summary>A block inserted at (x, y) of the view's sketch, reaching Width and Height from there.</summary>
        public SketchBlockInstance AddBlock(double x, double y, double width, double height)
        {
            SketchBlockInstance block = new SketchBlockInstance { Owner = this, Width = width, Height = height };
            block.InstancePosition = new MathPoint { ArrayData = new[] { x, y, 0 } };
            Blocks.Add(block);
            return block;
        }
    }
}
