// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    /// <summary>The host's interface under the name UserPMPage uses; SldWorks implements it.</summary>
    public interface ISldWorks
    {
        dynamic ActiveDoc { get; set; }
        void SendMsgToUser(string Message);
        int SendMsgToUser2(string Message, int Icon, int Buttons);
        object CreatePropertyManagerPage(string Title, int Options, object Handler, ref int Errors);
    }
}
