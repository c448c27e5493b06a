// Stand-in for the CAD program's Simulation add-in API (stubs/SolidWorks): called members only, reading the loaded model data file.
namespace SolidWorks.Interop.cosworks
{
    using System.IO;
    using System.Linq;

    public interface ICWStudy
    {
        string Name { get; }
        CWSolidManager SolidManager { get; }
        object Mesh { get; }
        object Results { get; }
        int RunAnalysis();
        object CreateImportedResultsPlot(string FileName, string PlotName, bool UseSurfaceNodes, out int ErrorCode);
    }

    public class CWStudy : ICWStudy
    {
        readonly ModelFile model;

        public CWStudy(ModelFile model) { this.model = model; }

        public string Name { get { return model.Study; } }

        public CWSolidManager SolidManager { get { return new CWSolidManager(model); } }

        /// <summary>Null when the model file holds no elements.</summary>
        public object Mesh { get { return model.Elements.Count == 0 ? null : new CWMesh(model); } }

        /// <summary>Null until the study is solved and when the model file holds no stresses.</summary>
        public object Results { get { return model.Solved && model.Stresses.Count > 0 ? new CWResults(model) : null; } }

        /// <summary>The stand-in solves nothing: the model file's stresses become the results; 1 when there are none to give.</summary>
        public int RunAnalysis()
        {
            model.Solved = true;
            return model.Stresses.Count > 0 ? 0 : 1;
        }

        /// <summary>Reads a "node,value" CSV file into a plot that the study keeps.</summary>
        public object CreateImportedResultsPlot(string FileName, string PlotName, bool UseSurfaceNodes, out int ErrorCode)
        {
            ErrorCode = File.Exists(FileName) ? 0 : 1;
            if (ErrorCode != 0) return null;
            CWPlot plot = new CWPlot { Name = PlotName, FileName = FileName,
                                       Values = File.ReadAllLines(FileName).Where(l => l.Contains(",")).Select(l => l.Split(',')).ToArray() };
            model.Plots.Add(plot);
            return plot;
        }
    }

    /// <summary>An imported result plot: its name, file and the (node, value) rows shown.</summary>
    public class CWPlot
    {
        public string Name, FileName;
        public string[][] Values;
    }
}
