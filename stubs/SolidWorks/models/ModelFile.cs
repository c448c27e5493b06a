// Stand-in for the Simulation's model database: reads a hand-made model data file (stubs/SolidWorks/models/*.txt).
//
// Format: one record a line, fields separated by blanks; '#' starts a comment. Numbers use '.'.
//   part <name>                        the solid (component and body name)
//   study <name>                       the active Simulation study; without it the document has no study
//   material <name> [<prop>=<value>]   material and its properties in N/mm² (EX, SIGYLD, SIGXT ...)
//   node <id> <x> <y> <z>              mesh node, coordinates in metres
//   element <id> <node> <node> ...     solid element and its nodes; without elements the study has no mesh
//   face <name> <element> ...          a face of the part and the elements on it
//   surface <node> <nx> <ny> <nz> ...  a surface node and its normal(s), three numbers a normal
//   stress <node> <sx> <sy> <sz> <txy> <txz> <tyz> <p1> <p2> <p3> <vm> <int>
//                                      nodal stress result in N/mm² (components, principal, von Mises, intensity)
//   unsolved                           the study has not been run: the results appear after RunAnalysis
namespace SolidWorks.Interop.cosworks
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Linq;

    public class ModelFile
    {
        public string Part = "", Study, Material = "";
        public Dictionary<string, double> Properties = new Dictionary<string, double>();
        public SortedDictionary<int, double[]> Nodes = new SortedDictionary<int, double[]>();
        public SortedDictionary<int, int[]> Elements = new SortedDictionary<int, int[]>();
        public Dictionary<string, int[]> Faces = new Dictionary<string, int[]>();
        public SortedDictionary<int, double[]> Normals = new SortedDictionary<int, double[]>();
        public SortedDictionary<int, double[]> Stresses = new SortedDictionary<int, double[]>();
        public bool Solved = true;
        /// <summary>Result plots created on the study, in order.</summary>
        public List<CWPlot> Plots = new List<CWPlot>();

        public static ModelFile Load(string path)
        {
            ModelFile m = new ModelFile();
            foreach (string raw in File.ReadAllLines(path))
            {
                string[] f = raw.Split('#')[0].Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                if (f.Length == 0) continue;
                double[] nums = f.Skip(1).Select(s => double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, out double d) ? d : 0).ToArray();
                switch (f[0])
                {
                    case "part": m.Part = f[1]; break;
                    case "study": m.Study = f[1]; break;
                    case "material":
                        m.Material = f[1];
                        foreach (string p in f.Skip(2))
                            m.Properties[p.Split('=')[0]] = double.Parse(p.Split('=')[1], CultureInfo.InvariantCulture);
                        break;
                    case "node": m.Nodes[(int)nums[0]] = nums.Skip(1).ToArray(); break;
                    case "element": m.Elements[(int)nums[0]] = nums.Skip(1).Select(d => (int)d).ToArray(); break;
                    case "face": m.Faces[f[1]] = nums.Skip(1).Select(d => (int)d).ToArray(); break;
                    case "surface": m.Normals[(int)nums[0]] = nums.Skip(1).ToArray(); break;
                    case "stress": m.Stresses[(int)nums[0]] = nums.Skip(1).ToArray(); break;
                    case "unsolved": m.Solved = false; break;
                    default: throw new InvalidDataException(path + ": unknown record '" + f[0] + "'");
                }
            }
            return m;
        }
    }
}
