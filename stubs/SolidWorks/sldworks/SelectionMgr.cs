// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System;

    /// <summary>The selection of a document: the objects selected in it, in order; GetSelectedObject6 counts from 1 and gives null past the end.</summary>
    public partial class SelectionMgr
    {
        public dynamic GetSelectedObject6(int Index, int Mark) { return Index >= 1 && Index <= Document.Selected.Count ? Document.Selected[Index - 1] : null; }
    }
}
