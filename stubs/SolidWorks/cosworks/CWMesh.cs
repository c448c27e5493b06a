// Stand-in for the CAD program's Simulation add-in API (stubs/SolidWorks): called members only, reading the loaded model data file.
namespace SolidWorks.Interop.cosworks
{
    using System;
    using System.Linq;
    using SolidWorks.Interop.sldworks;

    public interface ICWMesh
    {
        int GetSolidElementList(double Tolerance, int Option, out object Elements);
        int GetSurfaceNodesAndNormals(out object Nodes, out object NumNormals, out object Normals);
        int GetNodeLocation(int Node, out double X, out double Y, out double Z);
        int GetSolidNodeList(double Tolerance, int Option, out object Nodes);
        object GetElementDataFromEntity(object Entity, out int ElementCount);
    }

    public class CWMesh : ICWMesh
    {
        /// <summary>Values GetElementDataFromEntity gives per element: its number, its nodes, zeros to fill.</summary>
        const int ElementDataLength = 16;
        readonly ModelFile model;

        public CWMesh(ModelFile model) { this.model = model; }

        /// <summary>The numbers of all elements.</summary>
        public int GetSolidElementList(double Tolerance, int Option, out object Elements)
        {
            Elements = model.Elements.Keys.Select(id => (object)id).ToArray();
            return model.Elements.Count;
        }

        /// <summary>Surface node numbers, the number of normals of each, and all normals flat (three values each); DBNull when there are none.</summary>
        public int GetSurfaceNodesAndNormals(out object Nodes, out object NumNormals, out object Normals)
        {
            Nodes = NumNormals = Normals = DBNull.Value;
            if (model.Normals.Count == 0) return 0;
            Nodes = model.Normals.Keys.Select(id => (object)id).ToArray();
            NumNormals = model.Normals.Values.Select(n => (object)(n.Length / 3)).ToArray();
            Normals = model.Normals.Values.SelectMany(n => n).Select(v => (object)v).ToArray();
            return model.Normals.Count;
        }

        public int GetNodeLocation(int Node, out double X, out double Y, out double Z)
        {
            double[] c = model.Nodes[Node];
            X = c[0]; Y = c[1]; Z = c[2];
            return 0;
        }

        /// <summary>The numbers of all nodes.</summary>
        public int GetSolidNodeList(double Tolerance, int Option, out object Nodes)
        {
            Nodes = model.Nodes.Keys.Select(id => (object)id).ToArray();
            return model.Nodes.Count;
        }

        /// <summary>The elements on a face of the model.</summary>
        public object GetElementDataFromEntity(object Entity, out int ElementCount)
        {
            int[] elements = model.Faces[((Face2)Entity).Name];
            ElementCount = elements.Length;
            return elements.SelectMany(id => new[] { id }.Concat(model.Elements[id]).Concat(new int[ElementDataLength]).Take(ElementDataLength))
                           .Select(v => (object)v).ToArray();
        }
    }
}
