using System;
using System.Windows.Forms;
using SolidWorks.Interop.swconst;

namespace DalviMex
{
    public class cDragSWXObject
    {
        #region Field Declarations 

        SolidWorks.Interop.sldworks.SldWorks m_swXApp;

        /// <summary>
        /// SolidWorks mouse object that is used in the methods.
        /// </summary>
        public SolidWorks.Interop.sldworks.Mouse msMouse;

        /// <summary>
        /// Boolean that tells if SWX object is being dragged or not.
        /// </summary>
        private bool m_bIsDragging;

        /// <summary>
        /// Boolean to tell if mouse button pressed before dragging.
        /// </summary>
        private bool m_bIsMouseBtnDown;

        /// <summary>
        /// SketchBlockInstance that is currently selected and being dragged.
        /// </summary>
        private SolidWorks.Interop.sldworks.SketchBlockInstance m_swSketchBInst;

        /// <summary>
        /// Note that is currently selected and being dragged.
        /// </summary>
        private SolidWorks.Interop.sldworks.Annotation m_swDnAnnotation;

        /// <summary>
        /// Table annotation that is currently selected and being dragged.
        /// </summary>
        private SolidWorks.Interop.sldworks.Annotation m_swTblAnnotation;

        /// <summary>
        /// X, Y of mouse position when last mouse move event was performed.
        /// </summary>
        private int m_iMouseMoveX, m_iMouseMoveY;

        /// <summary>
        /// We need to offset the SketchBlockInstance to the center of the mouse while dragging, so we store these offsets.
        /// </summary>
        public double[] offset;

        [System.Runtime.InteropServices.DllImport("User32.dll")]
        private static extern short GetKeyState(int nVirtKey);

        #endregion

        /// <summary>
        /// Property to return if in drag mode or not.
        /// </summary>
        public bool DragMode
        {
            get { return m_bIsDragging; }
        }

        #region Constructors/Destructors 

        /// <summary>
        /// Constructor to initialize this as a new object.
        /// </summary>
        public cDragSWXObject(SolidWorks.Interop.sldworks.SldWorks swApp_IN)
        {
            offset = new double[2] { 0, 0 };
            m_swXApp = swApp_IN;
        }


        /// <summary>
        /// Detect whether a key is currently pressed.
        /// </summary>
        public bool IsPressed(int keycode)
        {
            // The high-order bit of GetKeyState is set while the key is held, so this reports the
            // live key state rather than a toggle state.
            return Convert.ToBoolean(GetKeyState(keycode) & 0x8000);
        }


        /// <summary>
        /// Function to handle the mouse down event.
        /// </summary>
        public int ms_MouseLBtnDownNotify(int x, int y, int WParam)
        {
            //when drag mode method finsihed, waiting for new drag mode start.
            if (m_bIsDragging == true)
            {
                // A click while dragging drops the item where it is. The button-down flag makes
                // the following button release clear the selection, so the dropped item is not
                // left highlighted.
                m_bIsDragging = false;
                m_bIsMouseBtnDown = true;
                m_swSketchBInst = null;
                m_swDnAnnotation = null;
                m_swTblAnnotation = null;
                // Zero in both coordinates marks "no move recorded yet", which forces the first
                // redraw of the next drag.
                m_iMouseMoveX = 0; m_iMouseMoveY = 0;
            }
            return 1; //User has handled the event.
        }


        /// <summary>
        /// Function to handle the mouse up event.
        /// </summary>
        public int ms_MouseLBtnUpNotify(int x, int y, int WParam)
        {
            //Release any selected objects if in drag mode or not
            if (m_bIsDragging == false && m_bIsMouseBtnDown == true)
            {
                ((SolidWorks.Interop.sldworks.ModelDoc2)m_swXApp.ActiveDoc).ClearSelection2(true);
                m_bIsMouseBtnDown = false;
            }
            return 1;     //User has handled the event
        }


        /// <summary>
        /// Function to handle the mouse move event.
        /// </summary>
        public int ms_MouseMoveNotify(int x, int y, int WParam)
        {
            // Each tracked item kind is handled in its own block. Only one is normally set,
            // because every MouseDown overload refuses a new item while drag mode is on.
            if (m_bIsDragging == true)
            {
                //*****************        Sketch Blocks       ****************//

                //we have a sketch object selected and are ready to dragging..
                if (m_swSketchBInst != null)
                {
                    //press escape key to cancel dragging
                    if (IsPressed((int)Keys.Escape) == true)
                    {
                        // The block must be the only selected item before deleting, because
                        // DeleteSelection2 removes whatever is selected; selecting with append
                        // false clears any other selection first.
                        if (m_swSketchBInst.Select(false, null) == true)
                        {
                            var swModel = m_swXApp.ActiveDoc as SolidWorks.Interop.sldworks.ModelDoc2;
                            if (swModel != null)
                            {
                                // The field is cleared before the delete and before the reset
                                // call, so the position update below is skipped for an item that
                                // no longer exists.
                                m_swSketchBInst = null;
                                swModel.Extension.DeleteSelection2((int)swDeleteSelectionOptions_e.swDelete_Absorbed);
                                // Reusing the mouse-down handler ends drag mode and clears all
                                // tracked items and the last mouse position. It also sets the
                                // button-down flag, so the next button release clears the
                                // selection.
                                ms_MouseLBtnDownNotify(0, 0, 0);
                            }
                        }
                    }

                    if (m_swSketchBInst != null)
                    {
                        // Redraw only when the cursor has moved more than one pixel on either axis
                        // since the last redraw, so sub-pixel jitter does not trigger a full
                        // graphics refresh. Both stored coordinates at zero mean no move has been
                        // recorded since the last reset, so the first move always redraws.
                        if ((Math.Abs(m_iMouseMoveX - x) > 1) || (Math.Abs(m_iMouseMoveY - y) > 1) || ((m_iMouseMoveX == 0) && (m_iMouseMoveY == 0)))
                        {
                            var swModel = m_swXApp.ActiveDoc as SolidWorks.Interop.sldworks.ModelDoc2;
                            if (swModel.GetType() == (int)swDocumentTypes_e.swDocDRAWING)
                            {
                                //get scale factor
                                var swDrawing = (SolidWorks.Interop.sldworks.DrawingDoc)swModel;
                                var swView = (SolidWorks.Interop.sldworks.View)swDrawing.GetFirstView();
                                dynamic PlacementScale = swView.ScaleRatio;
                                // Ratio of the first view's scale, for example a 1:2 view gives 2
                                // / 1 = 2.0. The value is computed but not used in the position
                                // below; ToModelCoordinates does its own scaling.
                                var scaleRatio = (double)(PlacementScale[1] / PlacementScale[0]);

                                var swMathTrans = (swModel.ActiveView as SolidWorks.Interop.sldworks.ModelView).Transform;
                                var oMathPoint = (m_swXApp.GetMathUtility() as SolidWorks.Interop.sldworks.MathUtility).CreatePoint((new double[3] { x, y, 0 })) as SolidWorks.Interop.sldworks.MathPoint;
                                // The view transform maps model space to screen space, so its
                                // inverse takes screen pixels back to model coordinates.
                                SolidWorks.Interop.sldworks.MathPoint modelMathPoint = oMathPoint.MultiplyTransform(swMathTrans.Inverse());  //MathPoint to ModelDoc Coordinates Transform. See Knowledge base Article ID: S-001812

                                var modelCoord = ToModelCoordinates(modelMathPoint);

                                // The offset is added after unscaling, so it is in model units and
                                // keeps the block's insertion point at a fixed distance from the
                                // cursor.
                                var tmpMathPoint = (m_swXApp.GetMathUtility() as SolidWorks.Interop.sldworks.MathUtility).CreatePoint((new double[3] { modelCoord[0] + offset[0], modelCoord[1] + offset[1], 0.0 })) as SolidWorks.Interop.sldworks.MathPoint; //Add  offsets
                                // Assigning a new point moves the whole block instance; the z
                                // coordinate is always zero on a drawing sheet.
                                m_swSketchBInst.InstancePosition = tmpMathPoint;

                                //Refresh graphics area
                                swModel.GraphicsRedraw2();
                                m_iMouseMoveX = x;
                                m_iMouseMoveY = y;
                            }
                        }
                    }
                    //End of code to handle drag of sketchblock instance

                }
                //*****************        Annotations       ****************//

                //we have a picked an annotation and are ready to dragging..
                if (m_swDnAnnotation != null)
                {
                    //press escape key to cancel dragging
                    if (IsPressed((int)Keys.Escape) == true)
                    {
                        // Select3 with append false makes the note or symbol the only selected
                        // item, so DeleteSelection2 removes just that annotation.
                        if (m_swDnAnnotation.Select3(false, null) == true)
                        {
                            var swModel = m_swXApp.ActiveDoc as SolidWorks.Interop.sldworks.ModelDoc2;
                            if (swModel != null)
                            {
                                m_swDnAnnotation = null;
                                swModel.Extension.DeleteSelection2((int)swDeleteSelectionOptions_e.swDelete_Absorbed);
                                ms_MouseLBtnDownNotify(0, 0, 0);
                            }
                        }
                    }
                    if (m_swDnAnnotation != null)
                    {
                        if ((Math.Abs(m_iMouseMoveX - x) > 1) || (Math.Abs(m_iMouseMoveY - y) > 1) || ((m_iMouseMoveX == 0) && (m_iMouseMoveY == 0)))
                        {
                            var swModel = m_swXApp.ActiveDoc as SolidWorks.Interop.sldworks.ModelDoc2;
                            if (swModel.GetType() == (int)swDocumentTypes_e.swDocDRAWING)
                            {
                                var swDrawing = (SolidWorks.Interop.sldworks.DrawingDoc)swModel;
                                var swMathUtil = (SolidWorks.Interop.sldworks.MathUtility)m_swXApp.GetMathUtility();
                                var swModelView = (SolidWorks.Interop.sldworks.ModelView)swModel.ActiveView;

                                //get scale factor
                                var swView = (SolidWorks.Interop.sldworks.View)swDrawing.GetFirstView();
                                dynamic PlacementScale = swView.ScaleRatio;
                                var scaleRatio = (double)(PlacementScale[1] / PlacementScale[0]);

                                var swMathTrans = swModelView.Transform;
                                SolidWorks.Interop.sldworks.MathPoint oMathPoint = swMathUtil.CreatePoint((new double[3] { x, y, 0 }));
                                // Unlike the block path, annotation positions are not divided by
                                // any view or sheet scale, so they are placed in sheet coordinates
                                // straight from the inverse transform.
                                oMathPoint = oMathPoint.MultiplyTransform(swMathTrans.Inverse()); //MathPoint to ModelDoc Coordinates Transform. See Knowledge base Article ID: S-001812

                                //Update annotation position with offsets
                                double[] newPosition = new double[3];
                                newPosition[0] = (double)(oMathPoint.ArrayData[0] + offset[0]);
                                newPosition[1] = (double)(oMathPoint.ArrayData[1] + offset[1]);
                                newPosition[2] = 0.0;
                                var bRet = m_swDnAnnotation.SetPosition2(newPosition[0], newPosition[1], newPosition[2]);

                                //Refresh graphics area
                                swModel.GraphicsRedraw2();
                                m_iMouseMoveX = x;
                                m_iMouseMoveY = y;
                            }
                        }
                    }

                    //End of code to handle drag of annotation
                }
                //*****************        Table Annotation       ****************//

                //we have a picked a Table annotation and are ready to dragging..
                if (m_swTblAnnotation != null)
                {
                    //press escape key to cancel dragging
                    if (IsPressed((int)Keys.Escape) == true)
                    {
                        // Same selection-then-delete order as for notes, so only the table is
                        // removed on Escape.
                        if (m_swTblAnnotation.Select3(false, null) == true)
                        {
                            var swModel = m_swXApp.ActiveDoc as SolidWorks.Interop.sldworks.ModelDoc2;
                            if (swModel != null)
                            {
                                m_swTblAnnotation = null;
                                swModel.Extension.DeleteSelection2((int)swDeleteSelectionOptions_e.swDelete_Absorbed);
                                ms_MouseLBtnDownNotify(0, 0, 0);
                            }
                        }
                    }
                    if (m_swTblAnnotation != null)
                    {
                        if ((Math.Abs(m_iMouseMoveX - x) > 1) || (Math.Abs(m_iMouseMoveY - y) > 1) || ((m_iMouseMoveX == 0) && (m_iMouseMoveY == 0)))
                        {
                            var swModel = m_swXApp.ActiveDoc as SolidWorks.Interop.sldworks.ModelDoc2;
                            if (swModel.GetType() == (int)swDocumentTypes_e.swDocDRAWING)
                            {
                                var swMathUtil = m_swXApp.GetMathUtility() as SolidWorks.Interop.sldworks.MathUtility;
                                var swView = (SolidWorks.Interop.sldworks.ModelView)swModel.ActiveView;
                                var swMathTrans = swView.Transform;
                                SolidWorks.Interop.sldworks.MathPoint oMathPoint = swMathUtil.CreatePoint((new double[3] { x, y, 0 }));
                                SolidWorks.Interop.sldworks.MathPoint modelMathPoint = oMathPoint.MultiplyTransform(swMathTrans.Inverse()); //MathPoint to ModelDoc Coordinates Transform. See Knowledge base Article ID: S-001812

                                //Update table position
                                var bRet = m_swTblAnnotation.SetPosition2(((double[])modelMathPoint.ArrayData)[0] + offset[0], ((double[])modelMathPoint.ArrayData)[1] + offset[1], ((double[])modelMathPoint.ArrayData)[2]);

                                //Refresh graphics area
                                swModel.GraphicsRedraw2();
                                m_iMouseMoveX = x;
                                m_iMouseMoveY = y;
                            }
                        }
                    }

                    //End of code to handle drag of table
                }
            }
            return 1;
        }

        /// <summary>
        /// Function to handle a left-button mouse down event.
        /// </summary>
        public void MouseDown(double x, double y, double z)
        {
            //Causes a left mouse button down event to occur where x, y, z is the selected point in the 3d space.
            SolidWorks.Interop.sldworks.IModelDoc Doc = m_swXApp.ActiveDoc;
            // This replays a left-button press at a model-space point so that SolidWorks selects
            // whatever lies there. The selection is then read back below.
            Doc.LBDownAt(1, x, y, z);

            //If the mouse button is already down then do not process the event
            if (m_bIsDragging == false)
            {
                //Get the selected item as a sketch block instance.
                SolidWorks.Interop.sldworks.SelectionMgr selMgr = Doc.SelectionManager;
                // Takes the first selected object with no mark filter. Drag mode starts only if
                // something is selected.
                m_swSketchBInst = selMgr.GetSelectedObject6(1, -1);
                if (m_swSketchBInst != null)
                {
                    m_bIsDragging = true;
                }
            }
        }

        /// <summary>
        /// Function to set the a sketchblock instance to be dragged.
        /// </summary>
        public void MouseDown(SolidWorks.Interop.sldworks.SketchBlockInstance swSketchBlockInst)
        {
            //If the mouse button is already down then do not process the event
            if (m_bIsDragging == false)
            {
                m_swSketchBInst = swSketchBlockInst;
                if (m_swSketchBInst != null)
                {
                    m_swSketchBInst.Select(false, null);
                    m_bIsDragging = true;
                }
            }
        }

        /// <summary>
        /// Function to set a note annotation to be dragged
        /// </summary>
        public void MouseDown(SolidWorks.Interop.sldworks.Note swNote)
        {
            //If the mouse button is already down then do not process the event
            if (m_bIsDragging == false)
            {
                // Notes and surface-finish symbols share one annotation field, so the last one set
                // is the one dragged.
                m_swDnAnnotation = swNote.GetAnnotation();
                if (m_swDnAnnotation != null)
                {
                    m_swDnAnnotation.Select2(false, -1);
                    m_bIsDragging = true;
                }
            }
        }

        /// <summary>
        /// Function to set a Table annotation to be dragged
        /// </summary>
        public void MouseDown(SolidWorks.Interop.sldworks.TableAnnotation swTableAnno)
        {
            //If the mouse button is already down then do not process the event
            if (m_bIsDragging == false)
            {
                m_swTblAnnotation = swTableAnno.GetAnnotation();
                if (m_swTblAnnotation != null)
                {
                    m_swTblAnnotation.Select2(false, -1);
                    m_bIsDragging = true;
                }
            }
        }


        /// <summary>
        /// Function to set a SFSymbol annotation to be dragged
        /// </summary>
        public void MouseDown(SolidWorks.Interop.sldworks.SFSymbol swSFSymbol)
        {
            //If the mouse button is already down then do not process the event
            if (m_bIsDragging == false)
            {
                m_swDnAnnotation = swSFSymbol.GetAnnotation();
                if (m_swDnAnnotation != null)
                {
                    m_swDnAnnotation.Select2(false, -1);
                    m_bIsDragging = true;
                }
            }
        }

        /// <summary>
        /// Function to set an annotation to be dragged.
        /// </summary>
        public void MouseDown(SolidWorks.Interop.sldworks.Annotation swAnno)
        {
            //If the mouse button is already down then do not process the event
            if (m_bIsDragging == false)
            {
                m_swDnAnnotation = swAnno;
                if (m_swDnAnnotation != null)
                {
                    m_swDnAnnotation.Select2(false, -1);
                    m_bIsDragging = true;
                }
            }
        }


        /// <summary>
        /// Function to initialize the mouse object.
        /// </summary>
        public void InitMouse()
        {
            var swModel = m_swXApp.ActiveDoc as SolidWorks.Interop.sldworks.ModelDoc2;
            SolidWorks.Interop.sldworks.ModelView swView = swModel.GetFirstModelView();
            // The mouse object comes from the first model view of the active document. It must be
            // fetched again whenever the active document changes.
            msMouse = swView.GetMouse();
        }


        /// <summary>
        /// Function to translate MathPoint position to Model Coordinates.
        /// </summary>
        private double[] ToModelCoordinates(SolidWorks.Interop.sldworks.MathPoint oPosition)
        {
            double[] point = new double[3];
            var view = this.m_swXApp.ActiveDoc.ActiveDrawingView as SolidWorks.Interop.sldworks.View;
            // Both factors default to 1, so a sheet with no readable properties leaves coordinates
            // unscaled.
            double sheetScale = 1;
            double viewScale = 1;
            // use the sheet scale when no drawing view is active
            if (view == null)
            {

                var sht = (m_swXApp.ActiveDoc as SolidWorks.Interop.sldworks.DrawingDoc).GetCurrentSheet() as SolidWorks.Interop.sldworks.Sheet;
                var propArr = sht.GetProperties() as object;
                if (propArr != null)
                {
                    // The 3rd and 4th items are the sheet scale.
                    sheetScale = (double)((propArr as Array).GetValue(2)) / (double)((propArr as Array).GetValue(3));
                }
                else
                    sheetScale = 1;
                point[0] = (double)((oPosition.ArrayData as Array).GetValue(0)) / sheetScale;
                point[1] = (double)((oPosition.ArrayData as Array).GetValue(1)) / sheetScale;
                point[2] = 0;
            }
            else
            {
                double[] viewOriginCoordinates = view.Position as double[];
                viewScale = view.ScaleDecimal;
                // Inside an active view, the view origin is subtracted before dividing by that
                // view's decimal scale. For example, with the origin at 0.1 and a 0.5 scale, a
                // point at 0.15 gives (0.15 − 0.1) / 0.5 = 0.1.
                point[0] = ((double)((oPosition.ArrayData as Array).GetValue(0)) - (double)(viewOriginCoordinates as Array).GetValue(0)) / viewScale;
                point[1] = ((double)((oPosition.ArrayData as Array).GetValue(1)) - (double)(viewOriginCoordinates as Array).GetValue(1)) / viewScale;
                point[2] = 0;
            }
            return point;
        }

        #endregion
    }
}
