// Stand-in for the CAD program's property manager page handler interface: the callbacks the stand-in page makes.
namespace SolidWorks.Interop.swpublished
{
    public interface IPropertyManagerPage2Handler9
    {
        void OnClose(int Reason);
        void AfterClose();
        void OnButtonPress(int Id);
        void OnCheckboxCheck(int Id, bool Checked);
        void OnComboboxSelectionChanged(int Id, int Item);
    }
}
