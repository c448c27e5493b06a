// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Linq;

    /// <summary>
    /// An annotation of a drawing view (note, table, symbol): its top left corner on the sheet, its
    /// lines of text and their angle. The stand-in has no fonts: a character is 0.6 text heights
    /// wide and the lines are 1.5 text heights apart; one with no text takes a square of one text height.
    /// </summary>
    public partial class Annotation
    {
        public View Owner { get; set; }
        public double[] Position { get; set; } = new double[3];
        public string[] Text { get; set; } = new string[0];
        public double TextHeight { get; set; } = 0.0035;
        /// <summary>Radians, anticlockwise.</summary>
        public double Angle { get; set; }

        public dynamic GetPosition() { return (double[])Position.Clone(); }

        /// <summary>The box of each line of text: its bottom left corner, width and height.</summary>
        public dynamic GetDisplayData()
        {
            DisplayData data = new DisplayData { Angle = Angle };
            for (int i = 0; i < Text.Length; i++)
            {
                double down = (1.5 * i + 1) * TextHeight;
                data.Texts.Add(new[] { Position[0] + down * Math.Sin(Angle), Position[1] - down * Math.Cos(Angle), Text[i].Length * 0.6 * TextHeight, TextHeight });
            }
            return data;
        }

        public bool SetPosition2(double X, double Y, double Z)
        {
            Position = new[] { X, Y, Z };
            return true;
        }

        public bool Select2(bool AppendFlag, int Mark) { return Owner.Sheet.Document.Select(this, AppendFlag); }

        public bool Select3(bool AppendFlag, object Data) { return Owner.Sheet.Document.Select(this, AppendFlag); }

        /// <summary>Whether the point of the sheet lies on the annotation's text.</summary>
        public bool Contains(double x, double y)
        {
            double dx = x - Position[0], dy = y - Position[1];
            double u = dx * Math.Cos(Angle) + dy * Math.Sin(Angle), v = dy * Math.Cos(Angle) - dx * Math.Sin(Angle);
            double width = Text.Length == 0 ? TextHeight : Text.Max(t => t.Length) * 0.6 * TextHeight;
            double height = Text.Length == 0 ? TextHeight : (1.5 * Text.Length - 0.5) * TextHeight;
            return u >= 0 && u <= width && v <= 0 && v >= -height;
        }
    }
}
