// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// A drawing document: its sheets, each with its views (the first one is the sheet itself), the
    /// current sheet and the active view. A drawing is built with NewSheet and InsertView and filled
    /// through the views (View.AddLine, ...) or the host's own calls (SketchManager, InsertNote).
    /// </summary>
    public partial class DrawingDoc : ModelDoc2
    {
        private View activeView;

        public DrawingDoc() { DocumentType = (int)SolidWorks.Interop.swconst.swDocumentTypes_e.swDocDRAWING; }

        public List<Sheet> Sheets { get; } = new List<Sheet>();

        public Sheet CurrentSheet { get; private set; }

        /// <summary>Adds a sheet, width and height in meters, scale Scale1:Scale2, and makes it current.</summary>
        public Sheet NewSheet(string name, double width, double height, double scale1 = 1, double scale2 = 1)
        {
            Sheet sheet = new Sheet { Name = name, Width = width, Height = height, Scale1 = scale1, Scale2 = scale2, Document = this };
            sheet.Views.Add(new View { Name = name, Sheet = sheet, IsSheet = true });
            Sheets.Add(sheet);
            ActivateSheet(name);
            return sheet;
        }

        /// <summary>Adds a view to the current sheet: the model origin at (x, y) on the sheet, drawn at Scale1:Scale2.</summary>
        public View InsertView(string name, double x, double y, double scale1 = 1, double scale2 = 1)
        {
            View view = new View { Name = name, Sheet = CurrentSheet, Origin = new[] { x, y }, Scale1 = scale1, Scale2 = scale2 };
            CurrentSheet.Views.Add(view);
            return view;
        }

        public dynamic ActiveDrawingView { get { return activeView; } }

        public object GetCurrentSheet() { return CurrentSheet; }

        /// <summary>The current sheet's own view; GetNextView goes on with its drawing views.</summary>
        public object GetFirstView() { return CurrentSheet == null ? null : CurrentSheet.Views[0]; }

        /// <summary>Makes the sheet current; no view is active then.</summary>
        public bool ActivateSheet(string Name)
        {
            Sheet sheet = Sheets.FirstOrDefault(s => s.Name == Name);
            if (sheet == null) return false;
            CurrentSheet = sheet;
            activeView = null;
            return true;
        }

        /// <summary>Makes the drawing view of that name active, and its sheet current.</summary>
        public bool ActivateView(string ViewName)
        {
            View view = Views.FirstOrDefault(v => v.Name == ViewName);
            if (view == null) return false;
            CurrentSheet = view.Sheet;
            activeView = view;
            return true;
        }

        internal override IEnumerable<View> Views { get { return Sheets.SelectMany(s => s.Views.Skip(1)); } }

        internal override View SketchView { get { return activeView ?? (View)GetFirstView(); } }

        internal override void Remove(View view)
        {
            view.Sheet.Views.Remove(view);
            if (activeView == view) activeView = null;
        }
    }
}
