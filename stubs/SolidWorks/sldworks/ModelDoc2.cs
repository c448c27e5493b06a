// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System;

    /// <summary>A document of the host. GetType gives its kind (swDocumentTypes_e), a setting of the stand-in. Its drawing side is in ModelDoc2.Drawing.cs.</summary>
    public partial class ModelDoc2 : IModelDoc
    {
        public int DocumentType { get; set; } = (int)SolidWorks.Interop.swconst.swDocumentTypes_e.swDocPART;
        public new int GetType() { return DocumentType; }
        public dynamic SelectionManager { get { return new SelectionMgr { Document = this }; } set { throw new NotImplementedException(); } }
        public SketchManager SketchManager { get { return sketchManager ?? (sketchManager = new SketchManager { Document = this }); } }
        public ModelDocExtension Extension { get { return new ModelDocExtension { Document = this }; } }
        public dynamic ActiveView { get { return GetFirstModelView(); } }
        public dynamic GetFirstModelView() { return modelView ?? (modelView = new ModelView()); }
        public void GraphicsRedraw2() { } // nothing is shown
        public void ClearSelection2(bool All) { Selected.Clear(); }
        public void WindowRedraw() { } // nothing is shown
        public Note InsertNote(string Text) { return SketchView == null ? null : new Note { Annotation = SketchView.AddAnnotation(SketchView.Origin[0], SketchView.Origin[1], Text.Split('\n')) }; }
        public bool DeleteSelection(bool Confirm) { return DeleteSelected(); }
        public void LBDownAt(int WParam, double X, double Y, double Z) { SelectAt(X, Y); }
    }
}
