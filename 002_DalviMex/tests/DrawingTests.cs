/*
 * Exercises the drawing raster and the view box on a drawing built in the constructor: an A4 sheet
 * with one 1:2 view whose plate outline touches the cells described there. The raster divides the
 * sheet into 1 cm cells and marks those touched by view geometry or annotations. It then searches
 * near a point for a free cell, optionally outside the view's box and a minimum distance away. The
 * view box is internal to the library and is reached through the reflective Box wrapper. xUnit
 * builds a fresh instance for every test, so marks never carry over from one test to the next.
 */
using System;
using System.Linq;
using System.Reflection;
using DalviMex.DrawingRaster;
using SolidWorks.Interop.sldworks;
using Xunit;

namespace DalviMex.Tests
{
    /// <summary>The drawing helpers on a stand-in drawing: an A4 sheet with a view "Front" of a plate.</summary>
    public class DrawingTests
    {
        private readonly SldWorks app = new SldWorks();
        private readonly DrawingDoc dwg = new DrawingDoc();
        private readonly View front;
        private readonly cDrawingRaster raster;

        public DrawingTests()
        {
            dwg.NewSheet("Sheet1", 0.297, 0.21);
            // A 0.18 x 0.1 plate at 1:2, its centre at (0.1, 0.1): on the sheet 0.055..0.145 x 0.075..0.125,
            // in the 1 cm cells of rows 7..12 and columns 5..14.
            front = dwg.InsertView("Front", 0.1, 0.1, 1, 2);
            front.AddLine(-0.09, -0.05, 0.09, -0.05);
            front.AddLine(0.09, -0.05, 0.09, 0.05);
            front.AddLine(0.09, 0.05, -0.09, 0.05);
            front.AddLine(-0.09, 0.05, -0.09, -0.05);
            app.ActiveDoc = dwg;
            // Cells are 0.01 by 0.01 sheet units, so a coordinate maps to a cell by dividing by
            // 0.01: x 0.115 falls in column 11, y 0.145 in row 14.
            raster = new cDrawingRaster(app, dwg, 0.01, 0.01);
        }

        /// <summary>
        /// Points are three-component arrays with z at 0, the form that the raster and box methods
        /// take and return.
        /// </summary>
        private static double[] Pt(double x, double y) { return new[] { x, y, 0 }; }

        [Fact]
        public void DrawingRaster_MarksTheDrawingAndFindsAFreeCell()
        {
            // The note at (0.2, 0.18) lies outside the view and should mark its own cell, around
            // column 20, row 17.
            Note note = dwg.InsertNote("FKM");
            ((Annotation)note.GetAnnotation()).SetPosition2(0.2, 0.18, 0);

            raster.ProcessCellsinViews();
            // The double overload takes sheet x then y: (0.055, 0.075) is the plate's lower-left
            // corner, in row 7, column 5.
            Assert.True(raster.IsCellInUse(0.055, 0.075));
            Assert.True(raster.IsCellInUse(0.201, 0.178));
            // Only the drawn geometry is marked, not the area it encloses, so the plate's interior
            // at (0.1, 0.1) stays free.
            Assert.False(raster.IsCellInUse(0.1, 0.1));

            double[] free = new double[3];
            // With the bounding-box option, the start point (0.115, 0.105) inside the view is
            // moved out above it. The view's top edge lies in row 12, and the answer is the centre
            // of row 14 in the same column: x 0.115, y 0.145.
            Assert.True(raster.GetFreeCellPos(Pt(0.115, 0.105), true, ref free));
            Assert.Equal(Pt(0.115, 0.145), free, new Near());
            Assert.False(raster.IsCellInUse(free[0], free[1]));
            raster.SetCellInUse(free[0], free[1]);
            // The integer overload takes row then column, so the cell marked at (0.115, 0.145)
            // reads back as row 14, column 11.
            Assert.True(raster.IsCellInUse(14, 11));

            // Busy cells are counted before drawing because the expected number of sketch lines
            // depends on them.
            int busy = raster.GetCellMatrix.Cast<bool>().Count(c => c);
            raster.DrawRaster();
            raster.DrawPoint(0.2, 0.1);
            View sheet = dwg.Sheets[0].Views[0];
            // The sheet view's sketch lines number one per grid row, one per grid column and two
            // per busy cell.
            Assert.Equal(raster.GetTotalCellMatrixRows + raster.GetTotalCellMatrixColumns + 2 * busy, sheet.SketchLines.Count);
            // Its annotations are the note plus one per grid row and one per grid column.
            Assert.Equal(1 + raster.GetTotalCellMatrixRows + raster.GetTotalCellMatrixColumns, sheet.Annotations.Count);
            // DrawPoint adds exactly one sketch point, at the given sheet coordinates.
            Assert.Equal(new[] { 0.2, 0.1 }, new[] { sheet.SketchPoints.Single().X, sheet.SketchPoints.Single().Y });

            // ClearMatrix resets every cell, including the one marked by SetCellInUse.
            raster.ClearMatrix();
            Assert.DoesNotContain(true, raster.GetCellMatrix.Cast<bool>());
        }

        [Fact]
        public void ViewBoxAndDragging()
        {
            // A box built from the view object and one built from its name must agree in every
            // property checked below.
            Box byView = new Box(dwg, front), byName = new Box(dwg, "Front");
            foreach (Box box in new[] { byView, byName })
            {
                Assert.Equal("Front", box.ViewName);
                // The anchor (0.055, 0.125) is the box's left x and top y. Width 0.09 and height
                // 0.05 are the plate's 0.18 by 0.1 at view scale 0.5, on a sheet of scale 1.
                Assert.Equal(new[] { 0.055, 0.125, 0, 0.09, 0.05, 0.5, 1 }, box.AnchorPoint.Concat(new[] { box.Width, box.Height, box.Scale, box.SheetScale }), new Near());
                Assert.True(box.ContainsPoint(Pt(0.1, 0.1)));
                // Quadrants count from the view centre (0.1, 0.1): 1 is right and up, 2 left and
                // up, 3 left and down, 4 right and down. (0.12, 0.08) lies right and below.
                Assert.Equal(4, box.GetQuadrant(Pt(0.12, 0.08)));
            }
            // The view's selection type is a hidden string (empty here): the host selects nothing and the view stays.
            Assert.False(byName.DeleteView());
            Assert.Contains(front, dwg.Sheets[0].Views);

            cDragSWXObject drag = new cDragSWXObject(app);
            // The test wires the mouse's button events itself, so the LButtonDown and LButtonUp
            // calls below reach the drag object's handlers.
            drag.InitMouse();
            drag.msMouse.MouseLBtnDownNotify += drag.ms_MouseLBtnDownNotify;
            drag.msMouse.MouseLBtnUpNotify += drag.ms_MouseLBtnUpNotify;
            Note note = dwg.InsertNote("FKM");
            SketchBlockInstance block = front.AddBlock(0.1, 0, 0.02, 0.02);
            TableAnnotation table = front.AddTable(0.2, 0.05, "1 Plate");
            SFSymbol symbol = front.AddSymbol(0.2, 0.1);
            // The same loop drives a note, a table, a symbol, a bare annotation and a sketch
            // block, and the dynamic call picks the MouseDown overload by the item's runtime type.
            foreach (object item in new object[] { note, table, symbol, note.GetAnnotation(), block })
            {
                ((dynamic)drag).MouseDown((dynamic)item);
                Assert.True(drag.DragMode);
                // Notes, tables and symbols are selected through their annotation; annotations and
                // blocks are selected as they are.
                Assert.Same(item is SketchBlockInstance || item is Annotation ? item : ((dynamic)item).GetAnnotation(), dwg.Selected.Single());
                // Pressing and releasing the button ends the drag and empties the selection before
                // the next item.
                drag.msMouse.LButtonDown(10, 10);
                drag.msMouse.LButtonUp(10, 10);
                Assert.False(drag.DragMode);
                Assert.Empty(dwg.Selected);
            }
            // A click on the sheet picks the block lying there: (0.15, 0.1) .. (0.16, 0.11).
            drag.MouseDown(0.155, 0.105, 0);
            // The coordinate overload picks by position. The block at view offset (0.1, 0) lands
            // at sheet x 0.1 + 0.1 × 0.5 = 0.15, y 0.1, with its 0.02 size scaled to 0.01, so
            // (0.155, 0.105) lies inside it.
            Assert.True(drag.DragMode);
            Assert.Same(block, dwg.Selected.Single());
        }

        [Theory]
        [InlineData(GeometryElements_e.Lines, 0)]
        [InlineData(GeometryElements_e.Arcs, 1)]
        [InlineData(GeometryElements_e.DimLines, 2)]
        [InlineData(GeometryElements_e.Annotations, 3)]
        [InlineData(GeometryElements_e.SketchLines, 4)]
        public void Filters_MarkOnlyTheirGeometry(GeometryElements_e filter, int kind)
        {
            // A second view at the same place and scale holds one element of each kind; the
            // comment beside each line gives its sheet cells.
            View view = dwg.InsertView("Detail", 0.1, 0.1, 1, 2);
            view.AddLine(-0.1, -0.09, 0.1, -0.09);               // row 5, columns 5..15
            view.AddArc(0, 0, 0.11, 0, 80);                       // from row 10, column 15 to row 15, column 10
            view.AddDimension(0.2, -0.1, 0.3, -0.1, -0.05);       // dimension line in row 2, columns 20..25
            // Activating the view puts the note and the sketch line created next into it, so
            // ProcessCellsinView sees them as part of this view.
            dwg.ActivateView("Detail");
            ((Annotation)dwg.InsertNote("FKM").GetAnnotation()).SetPosition2(0.2, 0.18, 0);  // row 17, column 20
            dwg.SketchManager.CreateLine(0.2, 0.11, 0, 0.3, 0.11, 0);                      // row 15, columns 20..25
            // Each sample is a row and column pair, listed in the order of the kind numbers in the
            // data, so sample i lies on the element of kind i.
            int[][] samples = { new[] { 5, 10 }, new[] { 15, 10 }, new[] { 2, 22 }, new[] { 17, 20 }, new[] { 15, 22 } };

            raster.ProcessCellsinView(view, filter);
            // The expected sequence is true only at index kind: each filter marks its own
            // element's cell and none of the others.
            Assert.Equal(samples.Select((s, i) => i == kind), samples.Select(s => raster.IsCellInUse(s[0], s[1])));
        }

        [Theory]
        [InlineData(false, 1, 0.135, 0.105)]
        [InlineData(true, 1, 0.115, 0.145)]
        [InlineData(true, 3, 0.115, 0.165)]
        public void BoundingBox_PutsThePointOutsideTheView_MinimumDistanceAway(bool onBoundingBox, int distance, double x, double y)
        {
            // The search starts from (0.115, 0.105), inside the view, in row 10, column 11.
            raster.ProcessCellsinViews();
            double[] free = new double[3];
            // Without the bounding box, the cell two columns to the right (column 13, x 0.135) is
            // free. With it, the point leaves the view upward: distance 1 gives row 14 and
            // distance 3 gives row 16.
            Assert.True(raster.GetFreeCellPos(Pt(0.115, 0.105), onBoundingBox, ref free, distance));
            Assert.Equal(Pt(x, y), free, new Near());
        }

        [Fact]
        public void NoFreeCell_GivesFalse()
        {
            // Marking every cell through the row and column overload leaves nothing for any search
            // to find.
            for (int i = 0; i < raster.GetTotalCellMatrixRows; i++)
                for (int j = 0; j < raster.GetTotalCellMatrixColumns; j++)
                    raster.SetCellInUse(i, j);
            double[] free = new double[3];
            // Even a start point that lies outside the view finds no cell.
            Assert.False(raster.GetFreeCellPos(Pt(0.2, 0.15), false, ref free));
            Assert.False(raster.GetFreeCellPos(Pt(0.115, 0.105), true, ref free));
            // a point in the sheet's last column: no neighbouring column beyond it
            Assert.False(raster.GetFreeCellPos(Pt(0.295, 0.205), false, ref free));
        }

        [Fact]
        public void BoundingBox_RowsBesideTheEdgeBusy_TheVerticalSearchStillCounts()
        {
            raster.ProcessCellsinViews();
            // Rows 12 and 13 are taken from column 13 to the sheet's right edge, beside the view's
            // top edge. The upward search still gives row 14, column 11, the same cell as with an
            // empty matrix.
            for (int j = 13; j < raster.GetTotalCellMatrixColumns; j++)
            {
                raster.SetCellInUse(12, j);
                raster.SetCellInUse(13, j);
            }
            double[] free = new double[3];
            Assert.True(raster.GetFreeCellPos(Pt(0.115, 0.105), true, ref free));
            Assert.Equal(Pt(0.115, 0.145), free, new Near());
        }

        // A point in each quadrant of the view: the free cell lies two cells to the side, or two cells up or
        // down once that one is taken.
        [Theory]
        [InlineData(0.115, 0.105, 1, 1, 1)]
        [InlineData(0.085, 0.105, 2, -1, 1)]
        [InlineData(0.085, 0.095, 3, -1, -1)]
        [InlineData(0.115, 0.095, 4, 1, -1)]
        public void Quadrants_ChooseTheSearchDirections(double x, double y, int quadrant, int right, int up)
        {
            // Each point is 0.015 or 0.005 from the centre (0.1, 0.1), so the quadrant follows the
            // signs: x 0.085 is left and y 0.095 is below.
            Assert.Equal(quadrant, new Box(dwg, front).GetQuadrant(Pt(x, y)));
            // Row and column come from truncating the coordinate times 100: (0.115, 0.105) gives
            // row 10, column 11.
            int row = (int)(y * 100), col = (int)(x * 100);
            double[] free = new double[3];
            // No view has been processed here, so only cells set by this test are busy. The first
            // answer lies two columns towards the quadrant's side, for example column 13 (x 0.135)
            // in quadrant 1.
            Assert.True(raster.GetFreeViewCellPos(front, Pt(x, y), false, ref free));
            Assert.Equal(Pt((col + 2 * right) * 0.01 + 0.005, row * 0.01 + 0.005), free, new Near());
            // Taking that cell turns the search vertical, two rows up or down: for quadrant 1 that
            // is row 12, centre y 0.125.
            raster.SetCellInUse(row, col + 2 * right);
            Assert.True(raster.GetFreeViewCellPos(front, Pt(x, y), false, ref free));
            Assert.Equal(Pt(col * 0.01 + 0.005, (row + 2 * up) * 0.01 + 0.005), free, new Near());
        }

        [Fact]
        public void ViewBox_EdgesAreInside_CentreLinesGoRightAndUp_UnknownViewLoadsNothing()
        {
            Box box = new Box(dwg, front);
            // The box spans from left to left plus width, and from top down to top minus height.
            double left = box.AnchorPoint[0], top = box.AnchorPoint[1], right = left + box.Width, bottom = top - box.Height;
            // Both corners count as inside, so the edges belong to the box.
            Assert.True(box.ContainsPoint(Pt(left, bottom)) && box.ContainsPoint(Pt(right, top)));
            // A point 0.001 beyond either edge is outside.
            Assert.False(box.ContainsPoint(Pt(right + 0.001, top)) || box.ContainsPoint(Pt(left, bottom - 0.001)));
            double cx = (left + right) / 2, cy = (top + bottom) / 2;
            // A point exactly on the vertical centre line counts as right, and one on the
            // horizontal centre line as up, giving quadrant 1. Moving 0.001 left gives 2, and
            // 0.001 down gives 4.
            Assert.Equal(new[] { 1, 2, 4 }, new[] { box.GetQuadrant(Pt(cx, cy)), box.GetQuadrant(Pt(cx - 0.001, cy)), box.GetQuadrant(Pt(cx, cy - 0.001)) });

            // A name with no matching view leaves ViewName empty, and LoadViewData and DeleteView
            // then report false.
            Box missing = new Box(dwg, "Missing");
            Assert.Equal("", missing.ViewName);
            Assert.False(missing.LoadViewData() || missing.DeleteView());
            // A plain model document in place of the drawing also gives an empty ViewName, even
            // with a real view.
            Assert.Equal("", new Box(new ModelDoc2(), front).ViewName);
        }

        /// <summary>The library's DrawingViewBox, internal to it: reached by reflection.</summary>
        private class Box
        {
            /// <summary>
            /// The type is looked up by its full name in the library's assembly, so renaming it
            /// there breaks every Box constructed here.
            /// </summary>
            private static readonly Type type = typeof(cDrawingRaster).Assembly.GetType("DrawingLayout.DrawingViewBox");
            private readonly object box;
            /// <summary>
            /// Activator picks the public instance constructor whose parameters fit the runtime
            /// types of the document and the view object or name.
            /// </summary>
            public Box(ModelDoc2 md, object view) { box = Activator.CreateInstance(type, BindingFlags.Instance | BindingFlags.Public, null, new[] { md, view }, null); }
            /// <summary>
            /// Properties and methods are looked up by name on each call.
            /// </summary>
            private object Get(string name) { return type.GetProperty(name).GetValue(box); }
            private object Call(string name, params object[] args) { return type.GetMethod(name).Invoke(box, args); }
            public string ViewName { get { return (string)Get("ViewName"); } }
            public double[] AnchorPoint { get { return (double[])Get("AnchorPoint"); } }
            public double Width { get { return (double)Get("Width"); } }
            public double Height { get { return (double)Get("Height"); } }
            public double Scale { get { return (double)Get("Scale"); } }
            public double SheetScale { get { return (double)Get("SheetScale"); } }
            public bool LoadViewData() { return (bool)Call("LoadViewData"); }
            public bool DeleteView() { return (bool)Call("DeleteView"); }
            public bool ContainsPoint(double[] p) { return (bool)Call("ContainsPoint", p); }
            public int GetQuadrant(double[] p) { return (int)Call("GetQuadrant", p); }
        }

        private class Near : System.Collections.Generic.IEqualityComparer<double>
        {
            /// <summary>
            /// Values within 1e-9 count as equal, which absorbs rounding in sums such as 0.1 +
            /// 0.05.
            /// </summary>
            public bool Equals(double a, double b) { return System.Math.Abs(a - b) < 1e-9; }
            /// <summary>
            /// A constant hash stops near-equal values from landing in different buckets, so Equals
            /// alone decides.
            /// </summary>
            public int GetHashCode(double d) { return 0; }
        }
    }
}
