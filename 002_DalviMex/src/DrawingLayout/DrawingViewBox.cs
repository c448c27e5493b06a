/*
 * Builds a rectangular box around one drawing view of a SolidWorks drawing. Both constructors
 * reject a null document, zero the position arrays and then call LoadViewData, which reads the
 * view's position, outline and scale and the current sheet's scale and size. From these it derives
 * the top-left anchor, width, height and the view position's offset from the box centre.
 * ContainsPoint and GetQuadrant test sheet points against that anchor and size. If loading fails
 * the name is cleared, so later LoadViewData and DeleteView calls return false.
 */
using System;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using SolidWorks.Interop.sldworks;
using SolidWorks.Interop.swconst;

namespace DrawingLayout
{
    internal class DrawingViewBox
    {
        #region Fields (13)

        private String m_sName;
        private double[] m_dViewPosition;
        /// <summary>
        /// Top-left corner of the view outline in sheet coordinates; ContainsPoint, GetQuadrant and
        /// DrawDebugPoints all measure from it.
        /// </summary>
        private double[] m_dAnchorPoint;
        private double m_dWidth;
        private double m_dHeight;
        private double m_dScale;
        private double m_dSheetScale;
        private double m_dSheetWidth;
        private double m_dSheetHeight;
        /// <summary>
        /// Offset of the view position from the outline centre, filled by LoadViewData.
        /// </summary>
        private double[] m_dBoxPosition;
        private ModelDoc2 m_pModelDoc;
        private SldWorks m_swApp;
        /// <summary>
        /// When set, LoadViewData reads this view directly instead of looking it up by activating
        /// m_sName.
        /// </summary>
        private View m_pView;

        #endregion

        //- Constructor ----------------------------------------------------------------------

        [MethodImpl(MethodImplOptions.NoInlining)]
        public DrawingViewBox(ModelDoc2 md, String sName)
        {
            // The arrays are created before the null check because LoadViewData writes into them
            // by index rather than replacing them.
            m_sName = "";
            m_dViewPosition = new double[3];
            m_dAnchorPoint = new double[3];
            m_dScale = 1.0;
            m_dSheetScale = 1.0;
            m_dBoxPosition = new double[3];
            if (md == null)
            {    // if document does not exist 
                throw new Exception(ResourceStrings.StringLookup.GetString(29816));
            }

            m_pModelDoc = md;
            m_sName = sName;
            m_dViewPosition[0] = 0;
            m_dViewPosition[1] = 0;
            m_dViewPosition[2] = 0;
            m_dAnchorPoint[0] = 0;
            m_dAnchorPoint[1] = 0;
            m_dAnchorPoint[2] = 0;
            m_dBoxPosition[0] = 0;
            m_dBoxPosition[1] = 0;
            m_dBoxPosition[2] = 0;
            // Loading here selects the view by name, so it also changes the document's active view
            // and sheet.
            if (!LoadViewData())
            {
                // otherwise it should not be highlightened
                m_sName = string.Empty;
            }
        }

        //- Constructor ----------------------------------------------------------------------
        [MethodImpl(MethodImplOptions.NoInlining)]
        public DrawingViewBox(ModelDoc2 md, View v)
        {
            m_sName = "";
            m_dViewPosition = new double[3];
            m_dAnchorPoint = new double[3];
            m_dScale = 1.0;
            m_dSheetScale = 1.0;
            m_dBoxPosition = new double[3];


            if (md == null)
            {    // if document does not exist 
                throw new Exception(ResourceStrings.StringLookup.GetString(29816));
            }
            if (v == null)
            {    // if view does not exist 
                throw new Exception(ResourceStrings.StringLookup.GetString(29878));
            }

            m_pModelDoc = md;
            // The name is taken from the view so DeleteView can select it by name later.
            m_sName = v.GetName2();
            m_pView = v;

            m_dViewPosition[0] = 0;
            m_dViewPosition[1] = 0;
            m_dViewPosition[2] = 0;
            m_dAnchorPoint[0] = 0;
            m_dAnchorPoint[1] = 0;
            m_dAnchorPoint[2] = 0;
            m_dBoxPosition[0] = 0;
            m_dBoxPosition[1] = 0;
            m_dBoxPosition[2] = 0;

            if (!LoadViewData())
            {
                // otherwise it should not be highlightened
                m_sName = string.Empty;
            }

        }

        #region Properties (10)


        // name of the drawing view
        public string ViewName
        {
            get
            {
                return m_sName;
            }
        }

        public double[] ViewPosition
        {
            get
            {
                return m_dViewPosition;
            }
            // The setter replaces the array reference, so LoadViewData then writes into the
            // caller's array.
            set { m_dViewPosition = value; }
        }

        public double[] AnchorPoint // top left corner of the view outline
        {
            get { return m_dAnchorPoint; }
            set
            {
                m_dAnchorPoint = value;
            }
        }

        public double[] BoxPosition
        {
            get { return m_dBoxPosition; }
            set
            {
                m_dBoxPosition = value;
            }
        }

        public double Width
        {
            get
            {
                return m_dWidth;
            }
            set
            {
                m_dWidth = value;
            }
        }

        public double Height
        {
            get
            {
                return m_dHeight;
            }
            set
            {
                m_dHeight = value;
            }
        }

        public double Scale
        {
            get
            {
                return m_dScale;
            }
            set
            {
                m_dScale = value;
            }
        }

        public double SheetScale
        {
            get
            {
                return m_dSheetScale;
            }
            set
            {
                m_dSheetScale = value;
            }
        }

        public double SheetWidth
        {
            get
            {
                return m_dSheetWidth;
            }
            set
            {
                m_dSheetWidth = value;
            }
        }

        public double SheetHeight
        {
            get
            {
                return m_dSheetHeight;
            }
            set
            {
                m_dSheetHeight = value;
            }
        }

        #endregion

        #region Methods (5)

        [MethodImpl(MethodImplOptions.NoInlining)]
        //- LoadViewData -----------------------------------------------------------------
        public bool LoadViewData()
        {
            if (m_pModelDoc == null)
                return false;
            if (m_sName == null || string.IsNullOrEmpty(m_sName))
                return false;
            if (m_pModelDoc.GetType() != (int)swDocumentTypes_e.swDocDRAWING)
                return false;

            // The cast only happens after the document type check above confirms it is a drawing.
            DrawingDoc swDrawingDoc = (DrawingDoc)m_pModelDoc;
            View pView = null;

            if (m_pView == null)
            {
                bool bRet;
                // ActivateView returns false when no view has this name, which ends the load
                // without touching any fields.
                bRet = swDrawingDoc.ActivateView(m_sName);
                if (bRet == false)
                    return false;//view not found

                pView = (View)swDrawingDoc.ActiveDrawingView;
                if (pView == null)//active view not found
                    return false;
            }
            else
            {
                pView = m_pView;
            }

            double[] position = (double[])pView.Position;
            //get view outline
            double[] dActiveViewOutline = (double[])pView.GetOutline();


            // Going through the Scale property instead of the field has the same effect, since the
            // setter only stores the value.
            Scale = pView.ScaleDecimal;
            m_dViewPosition[0] = position[0];
            m_dViewPosition[1] = position[1];
            // The z value is forced to 0 rather than copied, since all later arithmetic is planar.
            m_dViewPosition[2] = 0;

            bool retVal;

            // The name of the first view from GetFirstView is passed to ActivateSheet so that
            // GetCurrentSheet below returns that sheet; the returned flag is not checked.
            retVal = swDrawingDoc.ActivateSheet(((View)swDrawingDoc.GetFirstView()).Name);

            Sheet sheetCurrentSheet = (Sheet)swDrawingDoc.GetCurrentSheet();

            double[] dSheetProperties = (double[])sheetCurrentSheet.GetProperties2();

            // Elements 2 and 3 are divided to give the sheet scale, e.g. 1 and 2 give 0.5;
            // elements 5 and 6 are taken as sheet width and height.
            SheetScale = dSheetProperties[2] / dSheetProperties[3];
            SheetWidth = dSheetProperties[5];
            SheetHeight = dSheetProperties[6];
            // The outline is read as minimum x, minimum y, maximum x, maximum y.
            Width = dActiveViewOutline[2] - dActiveViewOutline[0];
            Height = dActiveViewOutline[3] - dActiveViewOutline[1];
            // The anchor pairs the left edge with the top edge, e.g. an outline of (0.1, 0.2, 0.3,
            // 0.3) gives anchor (0.1, 0.3), width 0.2 and height 0.1.
            AnchorPoint[0] = dActiveViewOutline[0];
            AnchorPoint[1] = dActiveViewOutline[3];
            AnchorPoint[2] = 0;
            // Both lines give the view position minus the box centre; with the outline above and a
            // position of (0.21, 0.24), the centre is (0.2, 0.25) and the box position is (0.01,
            // -0.01).
            BoxPosition[0] = m_dViewPosition[0] - AnchorPoint[0] - Width / 2;
            BoxPosition[1] = m_dViewPosition[1] + Height / 2 - AnchorPoint[1];
            BoxPosition[2] = 0;
            return true;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        // delete the drawing view
        public bool DeleteView()
        {
            if (m_pModelDoc == null)
            {    // if document does not exist
                return false;
            }
            if (m_sName == null || string.IsNullOrEmpty(m_sName))
            {    // if view does not exist
                return false;
            }
            if (m_pModelDoc.GetType() != (int)swDocumentTypes_e.swDocDRAWING)
            {
                return false;
            }

            bool boolstatus;

            // The entity type passed to SelectByID2 comes from the resource string table; the
            // selection replaces any existing one because the append flag is false.
            boolstatus = m_pModelDoc.Extension.SelectByID2(m_sName, ResourceStrings.StringLookup.GetString(29938), 0, 0, 0, false, 0, null, 0);

            if (boolstatus && m_pModelDoc.DeleteSelection(false))
            {
                // Clearing the document makes every later LoadViewData and DeleteView call return
                // false, so a deleted view cannot be deleted twice.
                m_pModelDoc = null;
                return true;
            }
            return false;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        // 
        public bool ContainsPoint(double[] dPosition)
        {
            // All four edges are inclusive and y runs downward from the top anchor, e.g. anchor
            // (0.1, 0.3), width 0.2 and height 0.1 accept (0.3, 0.2) but reject (0.31, 0.25).
            if (dPosition[0] >= m_dAnchorPoint[0] &&
                dPosition[0] <= m_dAnchorPoint[0] + m_dWidth &&
                dPosition[1] >= m_dAnchorPoint[1] - m_dHeight &&
                dPosition[1] <= m_dAnchorPoint[1])
                return true;
            else
                return false;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        //   return the quadrant of the view box that holds the position
        public int GetQuadrant(double[] dPosition)
        {
            double[] dCenter = new double[3];//0, 0, 0
            // The centre is found from the anchor and size, not from ViewPosition, so it matches
            // the outline even when the view position lies off-centre.
            dCenter[0] = m_dAnchorPoint[0] + m_dWidth / 2;
            dCenter[1] = m_dAnchorPoint[1] - m_dHeight / 2;
            dCenter[2] = 0;
            // Quadrants are numbered 1 to 4 counterclockwise from the upper right, and points on a
            // centre line count toward the right or upper side; with centre (0.2, 0.25), the point
            // (0.2, 0.2) gives 4.
            if (dPosition[0] >= dCenter[0])
            {
                if (dPosition[1] >= dCenter[1])
                    return 1;
                else
                    return 4;
            }
            else
            {
                if (dPosition[1] >= dCenter[1])
                    return 2;
                else
                    return 3;
            }
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        [Conditional("DEBUG")]
        // marks the corners of the view box and the view position
        public void DrawDebugPoints()
        {
            // Because of the Conditional attribute, calls to this method are dropped from builds
            // without DEBUG defined.
            SketchManager pSketchMgr = m_pModelDoc.SketchManager;
            SketchPoint pSketchPt = null;
            //set editing mode to add to database
            pSketchMgr.AddToDB = true;
            // Coordinates are divided by the sheet scale before sketching, e.g. 0.1 at a scale of
            // 0.5 is drawn at 0.2; the four corners come first, then the view position.
            pSketchPt = pSketchMgr.CreatePoint(m_dAnchorPoint[0] / m_dSheetScale, m_dAnchorPoint[1] / m_dSheetScale, 0);
            pSketchPt = pSketchMgr.CreatePoint(m_dAnchorPoint[0] / m_dSheetScale, (m_dAnchorPoint[1] - m_dHeight) / m_dSheetScale, 0);
            pSketchPt = pSketchMgr.CreatePoint((m_dAnchorPoint[0] + m_dWidth) / m_dSheetScale, (m_dAnchorPoint[1] - m_dHeight) / m_dSheetScale, 0);
            pSketchPt = pSketchMgr.CreatePoint((m_dAnchorPoint[0] + m_dWidth) / m_dSheetScale, m_dAnchorPoint[1] / m_dSheetScale, 0);
            pSketchPt = pSketchMgr.CreatePoint(m_dViewPosition[0] / m_dSheetScale, m_dViewPosition[1] / m_dSheetScale, 0);
            //reset editing mode to stop adding to database
            pSketchMgr.AddToDB = false;
        }
        #endregion
    }
}
