// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>A transform: p' = Scale * (Rotation p) + Translation, Rotation a 3x3 matrix by rows.</summary>
    public partial class MathTransform
    {
        public double[] Rotation { get; set; } = { 1, 0, 0, 0, 1, 0, 0, 0, 1 };
        public double[] Translation { get; set; } = new double[3];
        public double Scale { get; set; } = 1;

        public double[] Apply(double[] p)
        {
            double[] r = new double[3];
            for (int i = 0; i < 3; i++)
                r[i] = Scale * (Rotation[3 * i] * p[0] + Rotation[3 * i + 1] * p[1] + Rotation[3 * i + 2] * p[2]) + Translation[i];
            return r;
        }

        public dynamic Inverse()
        {
            MathTransform inverse = new MathTransform { Scale = 1 / Scale };
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 3; j++)
                    inverse.Rotation[3 * i + j] = Rotation[3 * j + i];
            double[] t = inverse.Apply(Translation);
            inverse.Translation = new[] { -t[0], -t[1], -t[2] };
            return inverse;
        }
    }
}
