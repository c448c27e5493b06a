// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// The CAD program itself. Its revision number and language are settings of the stand-in; the
    /// objects of the loaded add-ins are kept by name; messages to the user are recorded and printed.
    /// </summary>
    public partial class SldWorks
    {
        /// <summary>Revision number the host reports, "major.minor.build" (major 27 is the 2019 release).</summary>
        public string Revision { get; set; } = "27.0.0";

        /// <summary>Language of the host's user interface, e.g. "en" or "de".</summary>
        public string Language { get; set; } = "en";

        /// <summary>Objects of the loaded add-ins, by the name GetAddInObject is asked for.</summary>
        public Dictionary<string, object> AddInObjects { get; } = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);

        /// <summary>Every message shown to the user, in order.</summary>
        public List<string> Messages { get; } = new List<string>();

        /// <summary>The document in the host's active window, or null.</summary>
        public dynamic ActiveDoc { get; set; }

        public SldWorks() { }

        public SldWorks(string revision) { Revision = revision; }

        public string RevisionNumber() { return Revision; }

        public string GetCurrentLanguage() { return Language; }

        public object GetAddInObject(string clsid)
        {
            object addin;
            return AddInObjects.TryGetValue(clsid, out addin) ? addin : null;
        }

        /// <summary>Records and prints the message; the next of Answers is the button pressed, else the first (OK).</summary>
        public int SendMsgToUser2(string message, int icon, int buttons)
        {
            Messages.Add(message);
            Console.WriteLine("[host message] " + message);
            return Answers.Count > 0 ? Answers.Dequeue() : 1;
        }

        public dynamic GetMathUtility() { return new MathUtility(); }
    }
}
