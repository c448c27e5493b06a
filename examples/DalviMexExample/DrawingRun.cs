/*
 * Builds a small drawing in code, then drives three parts of the DalviMex library on it and prints
 * each result through Job: the cell raster of the sheet, the internal view box reached by
 * reflection, and mouse dragging of annotations and a block. The raster steps depend on their
 * order: cells are first marked view by view and then queried, then cleared, and finally all
 * filled. The drag steps attach the mouse handlers before any simulated button or move events are
 * sent.
 */
using System;
using System.Linq;
using System.Reflection;
using DalviMex;
using DalviMex.DrawingRaster;
using SolidWorks.Interop.sldworks;

// The drawing helpers on a drawing of the stand-in host: an A4 sheet with a view of a plate,
// a dimension, a note, a table, a symbol and a block.
static class DrawingRun
{
    /// <summary>
    /// Prints "name: result". A thrown exception is printed as its type and message, so one failing
    /// job does not stop the later ones.
    /// </summary>
    static void Job(string name, Func<object> job)
    {
        object result;
        // Calls made through reflection wrap their exception in TargetInvocationException, so the
        // inner exception is unwrapped to show the library's own error.
        try { result = job(); } catch (Exception e) { e = e is TargetInvocationException ? e.InnerException : e; result = e.GetType().Name + ": " + e.Message; }
        // Double arrays print with at most four decimals, e.g. { 0.1, 0.123456 } prints "0.1,
        // 0.1235".
        Console.WriteLine(name + ": " + (result is double[] ? string.Join(", ", ((double[])result).Select(d => d.ToString("0.####"))) : result));
    }

    // DrawingViewBox is internal to the library: reached by reflection.
    static readonly Type BoxType = typeof(cDrawingRaster).Assembly.GetType("DrawingLayout.DrawingViewBox");
    /// <summary>
    /// Looks up the public method by name alone on the internal type.
    /// </summary>
    static object Call(object box, string name, params object[] args) { return BoxType.GetMethod(name).Invoke(box, args); }
    static object Get(object box, string name) { return BoxType.GetProperty(name).GetValue(box); }

    public static void Run()
    {
        SldWorks app = new SldWorks();
        DrawingDoc dwg = new DrawingDoc();
        app.ActiveDoc = dwg;
        dwg.NewSheet("Sheet1", 0.297, 0.21);
        View front = dwg.InsertView("Front", 0.1, 0.1, 1, 2);
        // The four lines form a rectangle 0.18 wide and 0.10 high, centred on the view origin; the
        // arc adds a full circle of radius 0.02 at its centre.
        front.AddLine(-0.09, -0.05, 0.09, -0.05);
        front.AddLine(0.09, -0.05, 0.09, 0.05);
        front.AddLine(0.09, 0.05, -0.09, 0.05);
        front.AddLine(-0.09, 0.05, -0.09, -0.05);
        front.AddArc(0, 0, 0.02, 0, 360);
        front.AddDimension(-0.09, -0.05, 0.09, -0.05, -0.03);
        Note note = dwg.InsertNote("Plate\nS235");
        ((Annotation)note.GetAnnotation()).SetPosition2(0.2, 0.18, 0);
        TableAnnotation table = front.AddTable(0.2, 0.06, "1 Plate 1", "2 Bolt 4");
        SFSymbol symbol = front.AddSymbol(0.16, 0.13, "Ra 3.2");
        // The first view of the sheet holds the block; the same view is later used to count what
        // the raster draws on the sheet.
        SketchBlockInstance block = dwg.Sheets[0].Views[0].AddBlock(0.25, 0.12, 0.02, 0.01);

        cDrawingRaster raster = new cDrawingRaster(app, dwg, 0.01, 0.01);
        // Cast<bool> flattens the cell matrix, so this counts the cells marked in use. Each
        // processing job returns it, which shows how many cells each kind of geometry adds.
        Func<int> busy = () => raster.GetCellMatrix.Cast<bool>().Count(c => c);
        // The same array receives every free position, so a call that writes nothing leaves the
        // previous job's values in the output.
        double[] free = new double[3];
        Job("raster rows x columns", () => raster.GetTotalCellMatrixRows + " x " + raster.GetTotalCellMatrixColumns);
        Job("ProcessCellsinView(Front, Lines) cells in use", () => { raster.ProcessCellsinView(front, GeometryElements_e.Lines); return busy(); });
        Job("+ Arcs", () => { raster.ProcessCellsinView(front, GeometryElements_e.Arcs); return busy(); });
        Job("+ DimLines", () => { raster.ProcessCellsinView(front, GeometryElements_e.DimLines); return busy(); });
        Job("ProcessCellsinViews (all) cells in use", () => { raster.ProcessCellsinViews(); return busy(); });
        Job("IsCellInUse plate corner (0.055, 0.075) / inside the plate (0.13, 0.09)", () => raster.IsCellInUse(0.055, 0.075) + " / " + raster.IsCellInUse(0.13, 0.09));
        // The same point is asked for three times: in the view, on the view's bounding box, and on
        // the bounding box with an extra argument of 3.
        Job("GetFreeCellPos (0.115, 0.105) in the view", () => raster.GetFreeCellPos(new[] { 0.115, 0.105, 0 }, false, ref free) + " at " + string.Join(", ", free));
        Job("GetFreeCellPos (0.115, 0.105) on the bounding box", () => raster.GetFreeCellPos(new[] { 0.115, 0.105, 0 }, true, ref free) + " at " + string.Join(", ", free));
        Job("GetFreeCellPos (0.115, 0.105) on the bounding box, 3 cells away", () => raster.GetFreeCellPos(new[] { 0.115, 0.105, 0 }, true, ref free, 3) + " at " + string.Join(", ", free));
        Job("GetFreeSheetCellPos (0.2, 0.1)", () => raster.GetFreeSheetCellPos(new[] { 0.2, 0.1, 0 }, ref free) + " at " + string.Join(", ", free));
        Job("SetCellInUse (0.205, 0.105), IsCellInUse", () => { raster.SetCellInUse(0.205, 0.105); return raster.IsCellInUse(10, 20); });
        View sheet = dwg.Sheets[0].Views[0];
        // The counts of sketch lines, notes and points on the sheet view show what DrawRaster and
        // DrawPoint added.
        Job("DrawRaster, DrawPoint (0.2, 0.1): sketch lines / notes / points on the sheet", () => { raster.DrawRaster(); raster.DrawPoint(0.2, 0.1); return sheet.SketchLines.Count + " / " + sheet.Annotations.Count + " / " + sheet.SketchPoints.Count; });
        Job("ClearMatrix cells in use", () => { raster.ClearMatrix(); return busy(); });
        Job("every cell in use: GetFreeSheetCellPos", () =>
        {
            // Marks every cell by row and column index, so the free-cell search that follows has
            // no free cell left.
            for (int i = 0; i < raster.GetTotalCellMatrixRows; i++)
                for (int j = 0; j < raster.GetTotalCellMatrixColumns; j++)
                    raster.SetCellInUse(i, j);
            return raster.GetFreeSheetCellPos(new[] { 0.2, 0.1, 0 }, ref free);
        });

        // Builds the view box from the View object and again from the view's name, so both ways of
        // building it can be compared.
        object byView = Activator.CreateInstance(BoxType, new object[] { dwg, front });
        object byName = Activator.CreateInstance(BoxType, new object[] { dwg, "Front" });
        // Takes the first two anchor coordinates and appends four numeric properties, giving a
        // double array that Job formats.
        foreach (object box in new[] { byView, byName })
            Job("DrawingViewBox " + Get(box, "ViewName") + ": anchor, width, height, scale, sheet scale", () => ((double[])Get(box, "AnchorPoint")).Take(2).Concat(new[] { "Width", "Height", "Scale", "SheetScale" }.Select(p => (double)Get(box, p))).ToArray());
        Job("LoadViewData", () => Call(byName, "LoadViewData"));
        Job("ContainsPoint (0.1, 0.1) / (0.2, 0.1)", () => Call(byView, "ContainsPoint", new[] { 0.1, 0.1, 0 }) + " / " + Call(byView, "ContainsPoint", new[] { 0.2, 0.1, 0 }));
        // The four points lie around (0.1, 0.1), offset by ±0.02 in x and ±0.01 in y: upper right,
        // upper left, lower left and lower right, in that order.
        Job("GetQuadrant (0.12, 0.11) (0.08, 0.11) (0.08, 0.09) (0.12, 0.09)", () => string.Join(" ", new[] { new[] { 0.12, 0.11, 0 }, new[] { 0.08, 0.11, 0 }, new[] { 0.08, 0.09, 0 }, new[] { 0.12, 0.09, 0 } }.Select(p => Call(byView, "GetQuadrant", p))));
        // A name that matches no view, to show what ViewName and LoadViewData give in that case.
        object missing = Activator.CreateInstance(BoxType, new object[] { dwg, "Missing" });
        Job("DrawingViewBox Missing: name, LoadViewData", () => "\"" + Get(missing, "ViewName") + "\", " + Call(missing, "LoadViewData"));
        // After DeleteView, this checks whether the Front view is still in the sheet's view list.
        Job("DeleteView (the view's selection type is a hidden string), Front still there", () => Call(byName, "DeleteView") + ", " + dwg.Sheets[0].Views.Contains(front));

        cDragSWXObject drag = new cDragSWXObject(app);
        drag.InitMouse();
        // The handlers are attached here, so the simulated msMouse events below reach the drag
        // object's own handlers.
        drag.msMouse.MouseLBtnDownNotify += drag.ms_MouseLBtnDownNotify;
        drag.msMouse.MouseMoveNotify += drag.ms_MouseMoveNotify;
        drag.msMouse.MouseLBtnUpNotify += drag.ms_MouseLBtnUpNotify;
        // Lists the drawing's selection: an annotation as its text lines joined by "|", anything
        // else by its type name.
        Func<string> selected = () => string.Join(",", dwg.Selected.Select(o => o is Annotation ? string.Join("|", ((Annotation)o).Text) : o.GetType().Name));
        // A block reports its instance position. An annotation reports its own position, and any
        // other item reports the position of its annotation, through dynamic calls.
        Func<object, object> where = o => o is SketchBlockInstance ? ((SketchBlockInstance)o).InstancePosition.ArrayData : (o is Annotation ? (dynamic)o : ((dynamic)o).GetAnnotation()).GetPosition();
        Job("MouseDown at (0.26, 0.125) on the sheet: drag mode, selected", () => { drag.MouseDown(0.26, 0.125, 0); return drag.DragMode + ", " + selected(); });
        Job("  button down, up: drag mode, selected", () => { drag.msMouse.LButtonDown(400, 500); drag.msMouse.LButtonUp(400, 500); return drag.DragMode + ", \"" + selected() + "\""; });
        // The note appears twice, once as itself and once as its annotation, so both MouseDown
        // paths are exercised.
        foreach (object item in new object[] { note, table, symbol, note.GetAnnotation(), block })
        {
            // Dynamic dispatch picks the MouseDown overload that matches the item's runtime type.
            Job("MouseDown(" + item.GetType().Name + "): drag mode, selected", () => { ((dynamic)drag).MouseDown((dynamic)item); return drag.DragMode + ", " + selected(); });
            // Moves the mouse to window point (400, 500) and then reads the item's position, which
            // shows whether dragging moved it.
            Job("  the user moves the mouse to (400, 500) of the window: position", () => { drag.msMouse.Move(400, 500); return where(item); });
            // Pressing and releasing the button at the same point shows the drag mode and
            // selection after the drag.
            Job("  button down, up: drag mode, selected", () => { drag.msMouse.LButtonDown(400, 500); drag.msMouse.LButtonUp(400, 500); return drag.DragMode + ", \"" + selected() + "\""; });
        }
    }
}
