// Namespace UserPMPage imports; it holds nothing that the add-in uses.
namespace DraveTra.Helper.SolidWorks
{
}
