// Stand-in for the CAD program's Simulation add-in API (stubs/SolidWorks): called members only, reading the loaded model data file.
namespace SolidWorks.Interop.cosworks
{
    using System.Linq;

    public interface ICWResults
    {
        object[] GetStressTensorValuesForAllNodesOfElement(object Elements, int Units, int StepNumber, out int ErrorCode);
        object GetStress(int Component, int StepNumber, object SelectedReferenceGeometry, int Units, out int ErrorCode);
    }

    /// <summary>The model file's nodal stresses, in N/mm² (the units asked for are not converted).</summary>
    public class CWResults : ICWResults
    {
        /// <summary>Mesh type in the tensor records: -1 for a solid mesh.</summary>
        const int SolidMesh = -1;
        readonly ModelFile model;

        public CWResults(ModelFile model) { this.model = model; }

        /// <summary>One record a node of each given element: element, mesh type, node, sx, sy, sz, txy, txz, tyz.</summary>
        public object[] GetStressTensorValuesForAllNodesOfElement(object Elements, int Units, int StepNumber, out int ErrorCode)
        {
            ErrorCode = 0;
            return ((object[])Elements).Select(e => (int)e)
                .SelectMany(e => model.Elements[e].Select(n => (object)new object[] { e, SolidMesh, n }.Concat(model.Stresses[n].Take(6).Cast<object>()).ToArray()))
                .ToArray();
        }

        /// <summary>Twelve values a node, flat: node, sx, sy, sz, txy, txz, tyz, p1, p2, p3, von Mises, intensity.</summary>
        public object GetStress(int Component, int StepNumber, object SelectedReferenceGeometry, int Units, out int ErrorCode)
        {
            ErrorCode = 0;
            return model.Stresses.SelectMany(s => new object[] { s.Key }.Concat(s.Value.Cast<object>())).ToArray();
        }
    }
}
