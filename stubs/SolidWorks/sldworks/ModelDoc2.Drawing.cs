// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>The drawing side of a document: its views, where sketching goes, selecting and deleting drawing objects. A part has none of it.</summary>
    public partial class ModelDoc2
    {
        private SketchManager sketchManager;
        private ModelView modelView;

        internal virtual IEnumerable<View> Views { get { return Enumerable.Empty<View>(); } }

        /// <summary>The view that sketch entities and notes go into.</summary>
        internal virtual View SketchView { get { return null; } }

        internal virtual void Remove(View view) { }

        internal bool Select(object item, bool append)
        {
            if (!append) Selected.Clear();
            if (!Selected.Contains(item)) Selected.Add(item);
            return true;
        }

        /// <summary>Deletes the selected views, annotations and blocks.</summary>
        internal bool DeleteSelected()
        {
            bool deleted = false;
            foreach (object item in Selected)
            {
                if (item is View) Remove((View)item);
                else if (item is Annotation) ((Annotation)item).Owner.Annotations.Remove((Annotation)item);
                else if (item is SketchBlockInstance) ((SketchBlockInstance)item).Owner.Blocks.Remove((SketchBlockInstance)item);
                else continue;
                deleted = true;
            }
            Selected.Clear();
            return deleted;
        }

        /// <summary>A click at a point of the sheet: selects the block, else the annotation, lying there on the current sheet.</summary>
        internal void SelectAt(double x, double y)
        {
            Selected.Clear();
            if (SketchView == null) return;
            List<View> views = SketchView.Sheet.Views;
            object hit = (object)views.SelectMany(v => v.Blocks).FirstOrDefault(b => b.Contains(x, y))
                ?? views.SelectMany(v => v.Annotations).FirstOrDefault(a => a.Contains(x, y));
            if (hit != null) Selected.Add(hit);
        }
    }
}
