// Stand-in for the CAD host's API (stubs/SolidWorks, one assembly): plain types named as the code uses them (classes partial), called members only, one file a type.
namespace SolidWorks.Interop.sldworks
{
    using System.Collections.Generic;
    using SolidWorks.Interop.swconst;

    /// <summary>A group box of a property manager page and the controls added to it.</summary>
    public partial class PropertyManagerPageGroup : IPropertyManagerPageGroup
    {
        /// <summary>
        /// Builds page controls for a group box, but only seven types: others, such as buttons or
        /// list boxes, give null here, where the host creates them; LeftAlign is ignored here,
        /// unlike the host, which uses it to place the control.
        /// </summary>
        public int Id { get; set; }
        public string Caption { get; set; }
        public PropertyManagerPageTab Tab { get; set; }
        public PropertyManagerPage2 Page { get; set; }
        public bool Expanded { get; set; }
        public bool Checked { get; set; }
        public List<PropertyManagerPageControl> Controls { get; } = new List<PropertyManagerPageControl>();

        public object AddControl(int ID, short ControlType, string Caption, short LeftAlign, int Options, string Tip)
        {
            PropertyManagerPageControl control;
            switch ((swPropertyManagerPageControlType_e)ControlType)
            {
                case swPropertyManagerPageControlType_e.swControlType_Label: control = new PropertyManagerPageLabel(); break;
                case swPropertyManagerPageControlType_e.swControlType_Checkbox: control = new PropertyManagerPageCheckbox(); break;
                case swPropertyManagerPageControlType_e.swControlType_Textbox: control = new PropertyManagerPageTextbox(); break;
                case swPropertyManagerPageControlType_e.swControlType_Combobox: control = new PropertyManagerPageCombobox(); break;
                case swPropertyManagerPageControlType_e.swControlType_Numberbox: control = new PropertyManagerPageNumberbox(); break;
                case swPropertyManagerPageControlType_e.swControlType_Selectionbox: control = new PropertyManagerPageSelectionbox(); break;
                case swPropertyManagerPageControlType_e.swControlType_BitmapButton: control = new PropertyManagerPageBitmapButton(); break;
                default: return null;
            }
            control.Id = ID;
            control.ControlType = ControlType;
            control.Caption = Caption;
            control.Tip = Tip;
            control.Visible = (Options & (int)swAddControlOptions_e.swControlOptions_Visible) != 0;
            control.Enabled = (Options & (int)swAddControlOptions_e.swControlOptions_Enabled) != 0;
            Controls.Add(control);
            Page.Controls[ID] = control;
            return control;
        }

        public object AddControl2(int ID, short ControlType, string Caption, short LeftAlign, int Options, string Tip)
        {
            return AddControl(ID, ControlType, Caption, LeftAlign, Options, Tip);
        }
    }
}
