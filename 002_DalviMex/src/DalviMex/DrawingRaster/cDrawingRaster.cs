using System;
using System.Runtime.CompilerServices;
using Microsoft.Win32;
using System.Diagnostics;

namespace DalviMex.DrawingRaster
{
    /// <summary>
    /// Divides the current sheet into a grid of cells of fixed size in drawing meters and keeps one
    /// busy flag per cell. Row 0 is at sheet y = 0 and column 0 at sheet x = 0. The grid is sized
    /// once, from the sheet that is current when the object is built.
    /// </summary>
    public class cDrawingRaster
    {
        #region Member Variables
        private SolidWorks.Interop.sldworks.SldWorks m_swApp;               //Instance of SolidWorks
        private SolidWorks.Interop.sldworks.ModelDoc2 m_swModel;            //Instance of SOLIDWORKS Model Document.
        private SolidWorks.Interop.sldworks.DrawingDoc m_swDrawingDoc;      //Instance of SOLIDWORKS Drawing Document.
        private SolidWorks.Interop.sldworks.Sheet m_swCurrSheet;        //SOLIDWORKS' current sheet.

        private int m_iCellMatrixRows;					//Total number of cell matrix rows for the entire sheet.
        private int m_iCellMatrixColumns;				//Total number of cell matrix columns for the entire sheet.
        private double m_dSheetWidth;					//Drawing sheet width.
        private double m_dSheetHeight;					//Drawing sheet height.
        private double m_dSheetScale;					//Drawing sheet scale.

        private bool[,] m_bCellMatrix;					//Cells matrix.
        private double m_dCellWidth;					//Cell width in drawing meters.
        private double m_dCellHeight;					//Cell height in drawing meters.
        #endregion
        
        #region Public Methods

        [MethodImpl(MethodImplOptions.NoInlining)] 
        public cDrawingRaster(SolidWorks.Interop.sldworks.SldWorks swApp, 
                              SolidWorks.Interop.sldworks.DrawingDoc swDrawing,								
                              double RasterCellWidth = 0.007,
                              double RasterCellHeight = 0.007)
        {
            // These start values hold only until SetRasterCellDimensions replaces them. If that
            // call fails, the constructor throws, so no caller ever sees a 1x1 grid.
            m_iCellMatrixRows = 1;
            m_iCellMatrixColumns = 1;
            m_dSheetScale = 1.0;

            if (swApp == null) throw new Exception("Invalid argument 'swApp', it's null");
            if (swDrawing == null) throw new Exception("Invalid argument 'swDrawing', it's null");

            // The same COM object is used both as the model document and as the drawing document.
            m_swModel = (SolidWorks.Interop.sldworks.ModelDoc2)swDrawing;
            m_swDrawingDoc = (SolidWorks.Interop.sldworks.DrawingDoc)swDrawing;
            m_swCurrSheet = (SolidWorks.Interop.sldworks.Sheet)m_swDrawingDoc.GetCurrentSheet();
            if (m_swCurrSheet == null) throw new Exception("Unable to get the drawing's current sheet");

            // The default 0.007 cells are 7 mm squares. Any size that is zero or negative, or
            // larger than the sheet, makes the constructor throw.
            if (SetRasterCellDimensions(RasterCellHeight, RasterCellWidth) == false)
                throw new Exception("The cells dimensions provided are not compatible with the model's size.");

        }

        //Gets the cell matrix
        public bool[,] GetCellMatrix
        {
            [MethodImpl(MethodImplOptions.NoInlining)] 
            get
            {
                // Returns the live matrix, not a copy, so changes the caller makes are seen by
                // every later search. It is indexed [row, column].
                return m_bCellMatrix;
            }
        }

        //Gets the cell width
        public double GetCellWidth
        {
            [MethodImpl(MethodImplOptions.NoInlining)] 
            get
            {
                return m_dCellWidth;
            }
        }

        //Gets the cell height
        public double GetCellHeight
        {
            [MethodImpl(MethodImplOptions.NoInlining)] 
            get
            {
                return m_dCellHeight;
            }
        }

        //Gets the total number of cell matrix rows.
        public int GetTotalCellMatrixRows
        {
            [MethodImpl(MethodImplOptions.NoInlining)] 
            get
            {
                return m_iCellMatrixRows;
            }
        }

        //Gets the total number of cell matrix columns.
        public int GetTotalCellMatrixColumns
        {
            [MethodImpl(MethodImplOptions.NoInlining)] 
            get
            {
                return m_iCellMatrixColumns;
            }
        }

        //Processes drawing view and fills out the raster data structure with information about the geometry elements contained in the view.
        [MethodImpl(MethodImplOptions.NoInlining)] 
        public void ProcessCellsinView(SolidWorks.Interop.sldworks.View swView,
            GeometryElements_e GeometryElements = GeometryElements_e.Lines | GeometryElements_e.Arcs | GeometryElements_e.DimLines | GeometryElements_e.Annotations | GeometryElements_e.SketchLines)
        {
            // A null view adds nothing to the grid and raises no error.
            if (swView == null) return;

            //Initialize some variables
            bool bProcessLines = (GeometryElements & GeometryElements_e.Lines) == GeometryElements_e.Lines;
            bool bProcessArcs = (GeometryElements & GeometryElements_e.Arcs) == GeometryElements_e.Arcs;
            bool bProcessDimLines = (GeometryElements & GeometryElements_e.DimLines) == GeometryElements_e.DimLines;
            bool bProcessAnnotations = (GeometryElements & GeometryElements_e.Annotations) == GeometryElements_e.Annotations;
            bool bProcessSketchLines = (GeometryElements & GeometryElements_e.SketchLines) == GeometryElements_e.SketchLines;

            //Set this view's lightweigth flag to false.
            swView.SetLightweightToResolved();

            //Get the view scale
            double ViewScale = swView.ScaleDecimal;

            //Get the view position
            double[] ViewPosition = (double[])swView.Position;

            //Get the polylines in the view
            if (bProcessLines || bProcessArcs)
            {
                // The count call runs first and gates the fetch, so the array is never read when
                // the view has no polylines.
                short flags = 0;
                int polyline_count = 0;
                if (swView.GetPolyLineCount5(flags, out polyline_count) > 0)
                {
                    double[] polylines_arr = (double[])swView.GetPolylines5(flags);

                    int i = 0;
                    while (i < polylines_arr.Length)
                    {
                        // Each record begins with its element type. When the type is 1, the next
                        // value is also read, and the header of that record grows by that value.
                        int myElementType = (int)polylines_arr[i];			//Element type. 0 => Line, 1 => Arc.
                        int myArcSlope = 0;									//Arc slope.     0 => Negative, 1 => Positive.          Only valid for arcs

                        if (myElementType == 1)	//Actually... this is an arc!!
                        {
                            // This stops on a truncated arc record instead of reading past the end
                            // of the array.
                            if (i + 1 >= polylines_arr.Length) break;		//To prevent exceptions while accessing the table ...
                            myArcSlope = (int)polylines_arr[i + 1];
                        }

                        // Seven header values follow the start offset: six values, then the
                        // coordinate count at offset 6. The coordinates themselves begin at offset
                        // 7.
                        int startCoord = i + 2 + myArcSlope;
                        // This stops when the count field would lie past the end of the array, so
                        // a short final record is skipped.
                        if (startCoord + 6 >= polylines_arr.Length) break;
                        int numCoords = (int)polylines_arr[startCoord + 6];

                        if (numCoords > 0)
                        {
                            int index = startCoord + 7;

                            if ((myElementType == 0 && bProcessLines)
                                || (myElementType == 1 && bProcessArcs))
                            {
                                // Each step takes a 3-value point (x, y, z) and the next one as
                                // one segment.
                                for (int j = index; j + 3 < index + 3 * numCoords; j = j + 3)
                                {
                                    double[] line0 = { polylines_arr[j], polylines_arr[j + 1], polylines_arr[j + 2] };
                                    double[] line1 = { polylines_arr[j + 3], polylines_arr[j + 4], polylines_arr[j + 5] };

                                    //Get actual line coordinates in drawing meters
                                    RasterSheetToMeters(ViewScale, ViewPosition, ref line0);
                                    RasterSheetToMeters(ViewScale, ViewPosition, ref line1);

                                    //Calculate the line cells
                                    RasterCellizeLine(line0, line1);
                                }
                            }
                        }

                        //Move to next item in the table.
                        i = startCoord + 7 + (3 * numCoords);
                    }
                }
            }

            //Get the dimension lines in the view
            if (bProcessDimLines && swView.GetDisplayDimensionCount() > 0)
            {
                object[] disp_dim_arr = (object[])swView.GetDisplayDimensions();
                foreach (SolidWorks.Interop.sldworks.DisplayDimension disp_dim in disp_dim_arr)
                {
                    SolidWorks.Interop.sldworks.DisplayData display_data = (SolidWorks.Interop.sldworks.DisplayData)disp_dim.GetDisplayData();
                    for (int i = 0; i < display_data.GetLineCount(); i++)
                    {
                        // The endpoints are taken from values 4 to 6 and 7 to 9 of each line
                        // record. They are used as sheet meters, with no view scaling.
                        double[] l = (double[])display_data.GetLineAtIndex3(i);

                        double[] line0 = { l[4], l[5], l[6] };
                        double[] line1 = { l[7], l[8], l[9] };

                        //Calculate the line cells
                        RasterCellizeLine(line0, line1);
                    }
                }
            }


            //Get the annotations in the view
            if (bProcessAnnotations && swView.GetAnnotationCount() > 0)
            {
                object[] annotations = (object[])swView.GetAnnotations();
                foreach (SolidWorks.Interop.sldworks.Annotation swAnnotation in annotations)
                {
                    double[] textPos = new double[2];                  
                    double textWidth, textHeight;
                    // Marks the four edges of the text box and both of its diagonals. The
                    // diagonals also mark cells across the inside of the box, not just around its
                    // border.
                    if (GetAnnotationBoundingBox(swAnnotation, ref textPos, out textWidth, out textHeight))
                    {
                        double[] sheetPoint1 = { textPos[0], textPos[1], 0 };
                        double[] sheetPoint2 = { textPos[0] + textWidth, textPos[1], 0 };
                        double[] sheetPoint3 = { textPos[0] + textWidth, textPos[1] + textHeight, 0 };
                        double[] sheetPoint4 = { textPos[0], textPos[1] + textHeight, 0 };

                        RasterCellizeLine(sheetPoint1, sheetPoint2);
                        RasterCellizeLine(sheetPoint2, sheetPoint3);
                        RasterCellizeLine(sheetPoint3, sheetPoint4);
                        RasterCellizeLine(sheetPoint4, sheetPoint1);
                        RasterCellizeLine(sheetPoint1, sheetPoint3);
                        RasterCellizeLine(sheetPoint2, sheetPoint4);
                    }
                    else
                    {
                        // With no text box, only the single cell under the annotation's position
                        // is marked.
                        double[] annPos = (double[])swAnnotation.GetPosition();
                        if (annPos != null) SetCellInUse(annPos[0], annPos[1]);
                    }
                }
            }

            //Get the skecthek entities in the view
            if (bProcessSketchLines)
            {
                SolidWorks.Interop.swconst.swCrossHatchFilter_e myCrossHatch = SolidWorks.Interop.swconst.swCrossHatchFilter_e.swCrossHatchInclude;
                if (swView.GetLineCount2((short)myCrossHatch) > 0)
                {
                    // Each line record holds 12 values. The two endpoints are values 6 to 8 and 9
                    // to 11, and they are in view space like the polylines.
                    double[] sketchLines_arr = (double[])swView.GetLines4((short)myCrossHatch);

                    for (int i = 0; i < sketchLines_arr.Length; i = i + 12)
                    {
                        double[] line0 = { sketchLines_arr[i + 6], sketchLines_arr[i + 7], sketchLines_arr[i + 8] };
                        double[] line1 = { sketchLines_arr[i + 9], sketchLines_arr[i + 10], sketchLines_arr[i + 11] };

                        RasterSheetToMeters(ViewScale, ViewPosition, ref line0);
                        RasterSheetToMeters(ViewScale, ViewPosition, ref line1);

                        RasterCellizeLine(line0, line1);
                    }
                }
            }
        }
        
        //Cellize all sheet views.
        [MethodImpl(MethodImplOptions.NoInlining)] 
        public void ProcessCellsinViews(GeometryElements_e GeometryElements = GeometryElements_e.Lines | GeometryElements_e.Arcs | GeometryElements_e.DimLines | GeometryElements_e.Annotations | GeometryElements_e.SketchLines)
        {
            // This walks every view that GetFirstView/GetNextView returns, starting with the first
            // one.
            SolidWorks.Interop.sldworks.View swView = (SolidWorks.Interop.sldworks.View)m_swDrawingDoc.GetFirstView();
            while (swView != null)
            {
                ProcessCellsinView(swView, GeometryElements);
                swView = (SolidWorks.Interop.sldworks.View)swView.GetNextView();
            }
        }

        //Receives a point on the sheet and returns the nearest point on an unbusy cell.
        [MethodImpl(MethodImplOptions.NoInlining)] 
        public bool GetFreeCellPos(double[] pt_sheet, bool arrange_pt_on_bounding_box, ref double[] pt_sheet_on_free_cell, int min_cell_distance_from_pt_sheet = 1)
        {
            if (pt_sheet == null) return false;
            if (pt_sheet_on_free_cell == null) return false;

            //Reset the output array values
            pt_sheet_on_free_cell[0] = 0.0;
            pt_sheet_on_free_cell[1] = 0.0;
            pt_sheet_on_free_cell[2] = 0.0;

            SolidWorks.Interop.sldworks.View swView = (SolidWorks.Interop.sldworks.View)m_swDrawingDoc.GetFirstView();
            if (swView != null)
            {
                // The first view returned is the sheet itself, so only real drawing views are
                // tested for containing the point.
                swView = (SolidWorks.Interop.sldworks.View)swView.GetNextView();
                while (swView != null)
                {
                    DrawingLayout.DrawingViewBox myView = new DrawingLayout.DrawingViewBox(m_swModel, swView);
                    if (myView.ContainsPoint(pt_sheet))
                    {
                        // Only the first view that contains the point is used. Its quadrant logic
                        // then picks the search directions.
                        return GetFreeViewCellPos(swView, pt_sheet, arrange_pt_on_bounding_box, ref pt_sheet_on_free_cell, min_cell_distance_from_pt_sheet);
                    }
                    else
                    {
                        //Get the next view
                        swView = (SolidWorks.Interop.sldworks.View)swView.GetNextView();
                    }
                }

                // When no drawing view contains the point, the search runs against the sheet's own
                // view box.
                return GetFreeSheetCellPos(pt_sheet, ref pt_sheet_on_free_cell, min_cell_distance_from_pt_sheet);
            }

            return false;
        }

        //Receives a point on the sheet and the swView where the point is located, then returns the nearest unbusy cell.
        [MethodImpl(MethodImplOptions.NoInlining)] 
        public bool GetFreeViewCellPos(SolidWorks.Interop.sldworks.View swView, double[] pt_sheet, bool arrange_pt_on_bounding_box, ref double[] pt_sheet_on_free_cell, int min_cell_distance_from_pt_sheet = 1)
        {
            if (swView == null) return false;
            if (pt_sheet == null) return false;
            if (pt_sheet_on_free_cell == null) return false;

            DrawingLayout.DrawingViewBox myView = new DrawingLayout.DrawingViewBox(m_swModel, swView);

            //Check the quadrant
            int myQuadrant = myView.GetQuadrant(pt_sheet);

            if (arrange_pt_on_bounding_box == false)
            {
                return GetFreeQuadrantCellPos(pt_sheet, myQuadrant, min_cell_distance_from_pt_sheet, ref pt_sheet_on_free_cell);
            }
            else
            {
                //Place the point on the view's bounding box
                double px = 0.0;
                double py = 0.0;
                // Picks the box corner that faces the quadrant. Quadrant 1 uses the anchor x plus
                // the width at the anchor y, which treats the anchor as the top-left corner. Any
                // other quadrant value leaves px and py at 0.
                switch (myQuadrant)
                {
                    case 1:
                        px = myView.AnchorPoint[0] + myView.Width;
                        py = myView.AnchorPoint[1];
                        break;
                    case 2:
                        px = myView.AnchorPoint[0];
                        py = myView.AnchorPoint[1];
                        break;
                    case 3:
                        px = myView.AnchorPoint[0];
                        py = myView.AnchorPoint[1] - myView.Height;
                        break;
                    case 4:
                        px = myView.AnchorPoint[0] + myView.Width;
                        py = myView.AnchorPoint[1] - myView.Height;
                        break;
                }

                // These are two candidate starts: the point moved straight onto the horizontal
                // edge, and the point moved straight onto the vertical edge.
                double[] pt_HorEdgeNearestPt = { pt_sheet[0], py, 0 };
                double[] pt_VerEdgeNearestPt = { px, pt_sheet[1], 0 };

                double[] pt_HorEdgeFreeNearestPt = new double[3];
                double[] pt_VerEdgeFreeNearestPt = new double[3];

                // The flags allow only the vertical search from the horizontal-edge start, and
                // only the horizontal search from the vertical-edge start.
                bool bHor = GetFreeQuadrantCellPos(pt_HorEdgeNearestPt, myQuadrant, min_cell_distance_from_pt_sheet, ref pt_HorEdgeFreeNearestPt, true, false);
                bool bVer = GetFreeQuadrantCellPos(pt_VerEdgeNearestPt, myQuadrant, min_cell_distance_from_pt_sheet, ref pt_VerEdgeFreeNearestPt, false, true);

                bool bResult = true;
                if (bHor && bVer)
                {
                    double[] mH = new double[3];
                    double[] mV = new double[3];

                    Vector_Substract(pt_sheet, pt_HorEdgeFreeNearestPt, ref mH);
                    Vector_Substract(pt_sheet, pt_VerEdgeFreeNearestPt, ref mV);

                    // The winner is whichever free point lies closer to the original point, not to
                    // its projection. On a tie, the vertical-edge result wins.
                    if (Vector_GetMagnitude(mH) < Vector_GetMagnitude(mV))
                        pt_sheet_on_free_cell = pt_HorEdgeFreeNearestPt;
                    else
                        pt_sheet_on_free_cell = pt_VerEdgeFreeNearestPt;
                }
                else if (bHor)
                    pt_sheet_on_free_cell = pt_HorEdgeFreeNearestPt;
                else if (bVer)
                    pt_sheet_on_free_cell = pt_VerEdgeFreeNearestPt;
                else
                {
                    // Even on failure the output is filled with the horizontal candidate, so
                    // callers still receive a point.
                    bResult = false;
                    pt_sheet_on_free_cell = pt_HorEdgeFreeNearestPt;
                }

                return bResult;
            }
        }

        //Receives a point on the sheet and returns the nearest free position, searching throgh the whole sheet.
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool GetFreeSheetCellPos(double[] pt_sheet, ref double[] pt_sheet_on_free_cell, int min_cell_distance_from_pt_sheet = 1)
        {
            if (pt_sheet == null) return false;
            if (pt_sheet_on_free_cell == null) return false;

            // The sheet view is used, with no edge projection, so the quadrant is taken relative
            // to the whole sheet's box.
            SolidWorks.Interop.sldworks.View swView = (SolidWorks.Interop.sldworks.View)m_swDrawingDoc.GetFirstView();
            if (swView != null)
            {
                return GetFreeViewCellPos(swView, pt_sheet, false, ref pt_sheet_on_free_cell, min_cell_distance_from_pt_sheet);
            }

            return false;
        }

        //Sets a cell in use
        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetCellInUse(double sheet_x, double sheet_y, bool bUsed = true)
        {
            int Row;
            int Col;
            // Points off the grid are clamped to the nearest edge cell, so this overload never
            // throws for coordinates outside the sheet.
            GetCellIndices(sheet_x, sheet_y, out Row, out Col);
            m_bCellMatrix[Row, Col] = bUsed;
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public void SetCellInUse(int row_index, int col_index, bool bUsed = true)
        {
            // Unlike the coordinate overloads, the index overloads throw rather than clamp.
            if (row_index < 0 || row_index >= m_iCellMatrixRows) throw new Exception("Index specified is out of range");
            if (col_index < 0 || col_index >= m_iCellMatrixColumns) throw new Exception("Index specified is out of range");

            m_bCellMatrix[row_index, col_index] = bUsed;
        }

        //Determine if a cell is in use based on given point in drawing meters
        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool IsCellInUse(double sheet_x, double sheet_y)
        {
            int iRow;
            int iCol;
            GetCellIndices(sheet_x, sheet_y, out iRow, out iCol);
            return m_bCellMatrix[iRow, iCol];
        }

        [MethodImpl(MethodImplOptions.NoInlining)]
        public bool IsCellInUse(int row_index, int col_index)
        {
            if (row_index < 0 || row_index >= m_iCellMatrixRows) throw new Exception("Index specified is out of range");
            if (col_index < 0 || col_index >= m_iCellMatrixColumns) throw new Exception("Index specified is out of range");

            return m_bCellMatrix[row_index, col_index];
        }

        //Resets the cell use flags.
        [MethodImpl(MethodImplOptions.NoInlining)] 
        public void ClearMatrix()
        {
            // Resets flags only. The grid size does not change, so a new sheet size needs a new
            // instance.
            for (int i = 0; i < m_iCellMatrixRows; ++i)
            {
                for (int j = 0; j < m_iCellMatrixColumns; ++j)
                {
                    m_bCellMatrix[i, j] = false;
                }
            }
        }

        #endregion
        #region Private Methods
        //Returns the annotation bounding box, only ONE of the notes bounding box that compose the annotation will be returned.
        [MethodImpl(MethodImplOptions.NoInlining)] 
        private static bool GetAnnotationBoundingBox(SolidWorks.Interop.sldworks.Annotation swAnnotation, ref double[] bb_pos, out double bb_width, out double bb_height)
        {
            bb_pos = new double[2];
            bb_pos[0] = 0.0;
            bb_pos[1] = 0.0;
            bb_width = 0.0;
            bb_height = 0.0;

            if (swAnnotation == null) return false;

            SolidWorks.Interop.sldworks.DisplayData swDisplayData = (SolidWorks.Interop.sldworks.DisplayData)swAnnotation.GetDisplayData();
            int iTextCount = swDisplayData.GetTextCount();
            if (iTextCount == 0) return false;

            double dAnn_Angle = swDisplayData.GetTextAngleAtIndex(0);
            double[] dAnn_Pos = (double[])swAnnotation.GetPosition();

            // These bounds start well outside any sheet size, so the first text line always
            // replaces them.
            double minX = 10000.0;
            double minY = 10000.0;
            double maxX = -10000.0;
            double maxY = -10000.0;

            for (int i = 0; i <= (iTextCount - 1); i++) //Iterate on the Note's lines of text
            {
                //Get Relative coordinates in meters for this string of text
                double[] textCoords = (double[])swDisplayData.GetTextPositionAtIndex(i);
                double relx = textCoords[0] - dAnn_Pos[0];
                double rely = textCoords[1] - dAnn_Pos[1];

                //Rotate them
                double relx_r = relx * Math.Cos(-dAnn_Angle) - rely * Math.Sin(-dAnn_Angle);
                double rely_r = relx * Math.Sin(-dAnn_Angle) + rely * Math.Cos(-dAnn_Angle);

                double txtWidth = swDisplayData.GetTextInBoxWidthAtIndex(i);
                double txtHeight = swDisplayData.GetTextHeightAtIndex(i);

                minX = Math.Min(relx_r, minX);
                minY = Math.Min(rely_r, minY);
                // The maxima add each line's box width and height; the minima use the raw
                // positions.
                maxX = Math.Max(relx_r + txtWidth, maxX);
                maxY = Math.Max(rely_r + txtHeight, maxY);
            }

            //Delta x and y relative to the note
            double txtDeltaX = minX;
            double txtDeltaY = minY;

            //Un-rotate the delta
            double txtDelta_x_U = txtDeltaX * Math.Cos(dAnn_Angle) - txtDeltaY * Math.Sin(dAnn_Angle);
            double txtDelta_y_U = txtDeltaX * Math.Sin(dAnn_Angle) + txtDeltaY * Math.Cos(dAnn_Angle);

            bb_pos[0] = txtDelta_x_U + dAnn_Pos[0];
            bb_pos[1] = txtDelta_y_U + dAnn_Pos[1];
            bb_width = maxX - minX;
            bb_height = maxY - minY;

            return true;
        }

        //Converts a point from view coordinates to drawing sheet meters using the view scale and position.
        [MethodImpl(MethodImplOptions.NoInlining)] 
        private void RasterSheetToMeters(double dScale, double[] pPosition, ref double[] myPoint)
        {
            // Only x and y are transformed; z is left as given. For example, with scale 0.5,
            // position (0.1, 0.2) and point (0.04, 0.02), the result is (0.12, 0.21).
            myPoint[0] = myPoint[0] * dScale + pPosition[0];
            myPoint[1] = myPoint[1] * dScale + pPosition[1];
        }

        //Sets the raster cell's dimensions in drawing meters.
        [MethodImpl(MethodImplOptions.NoInlining)] 
        private bool SetRasterCellDimensions(double RasterCellHeight, double RasterCellWidth)
        {
            // From the sheet properties, values 2 and 3 give the scale as a ratio, and values 5
            // and 6 give the sheet width and height in meters.
            double[] objProps = (double[])m_swCurrSheet.GetProperties2();
            m_dSheetScale = objProps[2] / objProps[3];
            m_dSheetWidth = objProps[5];
            m_dSheetHeight = objProps[6];

            if (RasterCellWidth <= 0 || RasterCellHeight <= 0) return false;

            if (RasterCellWidth > m_dSheetWidth || RasterCellHeight > m_dSheetHeight)
                return false;

            //Set cell dimensions
            m_dCellHeight = RasterCellHeight;
            m_dCellWidth = RasterCellWidth;

            //Get the number of cells required to fill width of the sheet
            m_iCellMatrixRows = (int)(m_dSheetHeight / m_dCellHeight) + 1;
            m_iCellMatrixColumns = (int)(m_dSheetWidth / m_dCellWidth) + 1;

            //Check if there are no cells to process
            if ((m_iCellMatrixRows <= 0) || (m_iCellMatrixColumns <= 0))
                return false;

            //Create the cell matrix to be used by the raster utility
            m_bCellMatrix = new bool[m_iCellMatrixRows, m_iCellMatrixColumns];

            //Initialize the cell matrix
            ClearMatrix();

            return true;
        }

        //Calculates the cell indices of a point given in drawing meters, limited to the matrix bounds.
        [MethodImpl(MethodImplOptions.NoInlining)]
        private void GetCellIndices(double sheet_x, double sheet_y, out int row_index, out int col_index)
        {
            // The quotient is truncated and then clamped to the grid. For example, x = 0.0245 with
            // 0.007 cells gives column 3; a negative x gives column 0.
            col_index = (int)((sheet_x * 1000.0) / (m_dCellWidth * 1000.0));
            if (col_index < 0) col_index = 0;
            if (col_index > (m_iCellMatrixColumns - 1)) col_index = (m_iCellMatrixColumns - 1);

            row_index = (int)((sheet_y * 1000.0) / (m_dCellHeight * 1000.0));
            if (row_index < 0) row_index = 0;
            if (row_index > (m_iCellMatrixRows - 1)) row_index = (m_iCellMatrixRows - 1);
        }

        //Sets the cells used based on a line defined by two points
        [MethodImpl(MethodImplOptions.NoInlining)] 
        private void RasterCellizeLine(double[] sheetPoint0, double[] sheetPoint1)
        {
            // Rasterizes in cell-index space. Both end cells are always marked, and the cells in
            // between are sampled once per cell length along the line.
            double[] V = new double[3];
            double[] s0_int = new double[3];
            double[] s1_int = new double[3];

            int cell0_i = 0; //Cell index on row
            int cell0_j = 0; //Cell index on column

            //Calculate the cell indices for the first point
            GetCellIndices(sheetPoint0[0], sheetPoint0[1], out cell0_i, out cell0_j);

            int cell1_i = 0; //Cell index on row
            int cell1_j = 0; //Cell index on column

            //Calculate the cell indices for the second point
            GetCellIndices(sheetPoint1[0], sheetPoint1[1], out cell1_i, out cell1_j);

            //Mark the cells where the extremes points are at
            SetCellInUse(cell0_i, cell0_j);
            SetCellInUse(cell1_i, cell1_j);

            //If both points are in the same cell then we are done here
            if ((cell0_i == cell1_i) && (cell0_j == cell1_j))
                return;

            //Calculate a unit vector and get its magnitude
            s0_int[0] = cell0_j; s0_int[1] = cell0_i; s0_int[2] = 0;
            s1_int[0] = cell1_j; s1_int[1] = cell1_i; s1_int[2] = 0;

            // Vector_Substract(A, B) gives B - A, so V points from the first end cell to the
            // second.
            Vector_Substract(s0_int, s1_int, ref V);

            double length_units = Vector_GetMagnitude(V);

            //Check if the points are grater than one unit appart
            if (length_units > 1)
            {
                //Calculate the unit vector
                double[] U = new double[3];
                Vector_GetUnitVector(V, ref U);

                // For example, cells (0,0) to (3,4) give a length of 5. Samples at 1 to 4 truncate
                // to the cells in between, and the end cell was marked above.
                for (double j = 1; j < length_units; j++)
                {
                    int iCol = (int)(s0_int[0] + U[0] * j);					
                    int iRow = (int)(s0_int[1] + U[1] * j);
                    
                    //Activate the cells the lies in the path
                    m_bCellMatrix[iRow, iCol] = true;
                }
            }
        }

        //Gets the sheet point that represents the middle of the a given cell
        [MethodImpl(MethodImplOptions.NoInlining)]
        private double[] GetCellSheetPos(int row, int col)
        {
            double[] pt_sheet = new double[3];
            // Returns the center of the cell. For example, row 2 and column 3 with 0.007 cells
            // give (0.0245, 0.0175).
            pt_sheet[0] = (col * GetCellWidth) + (GetCellWidth / 2.0);
            pt_sheet[1] = (row * GetCellHeight) + (GetCellHeight / 2.0);
            pt_sheet[2] = 0.0;

            return pt_sheet;
        }

        //Provides the nearest unbusy cell from a given point and quadrant.
        [MethodImpl(MethodImplOptions.NoInlining)]
        private bool GetFreeQuadrantCellPos(double[] pt_sheet, int myQuadrant, int min_cell_distance_from_pt_sheet, ref double[] pt_sheet_on_free_cell, bool bCheckQ12 = true, bool bCheckQ14 = true)
        {
            int row = 0;
            int col = 0;
            bool bVerticalMove = false;
            bool bResult = true;

            //Both flags false? do nothing
            if (bCheckQ12 == false && bCheckQ14 == false)
            {
                pt_sheet_on_free_cell = pt_sheet;
                return false;
            }

            GetCellIndices(pt_sheet[0], pt_sheet[1], out row, out col);

            switch (myQuadrant)
            {
                case 1:
                    {
                        // With the default distance of 1, the search starts two cells up and two
                        // cells right of the point's cell.
                        int startRow = row + min_cell_distance_from_pt_sheet + 1;
                        int startCol = col + min_cell_distance_from_pt_sheet + 1;

                        int iQ1Row = GetNearestFreeRowInColumn(startRow, col, 1);
                        int iQ4Col = GetNearestFreeColInRow(startCol, row, 1);

                        //Check if not found in positive direction
                        if (iQ1Row == -1)
                        {
                            // If the point's own column is full, the search tries once in the
                            // neighbouring column toward the quadrant, still from the same start
                            // row.
                            iQ1Row = GetNearestFreeRowInColumn(startRow, col + 1, 1);

                            //No free cell found... there are no free cell from here...
                            if (iQ1Row == -1)
                            {
                                if (bCheckQ12) bResult = false;
                                // The start cell is used as a fallback so that a point can still
                                // be produced. When this direction is searched, the false result
                                // tells the caller that this cell was not proven free.
                                iQ1Row = startRow;
                            }
                        }
                        if (iQ4Col == -1)
                        {
                            iQ4Col = GetNearestFreeColInRow(startCol, row + 1, 1);

                            //No free cell found... there are no free cell from here...
                            if (iQ4Col == -1)
                            {
                                if (bCheckQ14) bResult = false;
                                iQ4Col = startCol;
                            }
                        }

                        //Both flags are true, so get the nearest cell among Q1 and Q3
                        if (bCheckQ12 && bCheckQ14)
                        {
                            // The two directions are compared by how far past their start cells
                            // the free cell lies. On a tie, the horizontal move wins.
                            int iQ1ExtraDist = iQ1Row - startRow;
                            int iQ4ExtraDist = iQ4Col - startCol;

                            if (iQ1ExtraDist < iQ4ExtraDist)
                            {
                                row = iQ1Row;
                                bVerticalMove = true;
                            }
                            else
                            {
                                col = iQ4Col;
                                bVerticalMove = false;
                            }
                        }
                        else if (bCheckQ12)	//We should prefer the direction up.
                        {
                            row = iQ1Row;
                            bVerticalMove = true;
                        }
                        else //We should prefer the direction right.
                        {
                            col = iQ4Col;
                            bVerticalMove = false;
                        }
                    }
                    break;
                case 2:
                    //Initialize cell indices
                    {
                        int startRow = row + min_cell_distance_from_pt_sheet + 1;
                        int startCol = col - min_cell_distance_from_pt_sheet - 1;

                        //Get the nearest free row on current column in both directions
                        int iQ1Row = GetNearestFreeRowInColumn(startRow, col, 1);
                        int iQ2Col = GetNearestFreeColInRow(startCol, row, -1);

                        //Check if not found in positive direction
                        if (iQ1Row == -1)
                        {
                            iQ1Row = GetNearestFreeRowInColumn(startRow, col - 1, 1);

                            //No free cell found... there are no free cell from here...
                            if (iQ1Row == -1)
                            {
                                if (bCheckQ12) bResult = false;
                                iQ1Row = startRow;
                            }
                        }
                        if (iQ2Col == -1)
                        {
                            iQ2Col = GetNearestFreeColInRow(startCol, row + 1, -1);

                            //No free cell found... there are no free cell from here...
                            if (iQ2Col == -1)
                            {
                                if (bCheckQ14) bResult = false;
                                iQ2Col = startCol;
                            }
                        }

                        //Both flags are true, so get the nearest cell among Q1 and Q2
                        if (bCheckQ12 && bCheckQ14)
                        {
                            int iQ1ExtraDist = iQ1Row - startRow;
                            // Leftward and downward searches count distance as start minus found,
                            // so the value stays non-negative.
                            int iQ2ExtraDist = startCol - iQ2Col;

                            if (iQ1ExtraDist < iQ2ExtraDist)
                            {
                                row = iQ1Row;
                                bVerticalMove = true;
                            }
                            else
                            {
                                col = iQ2Col;
                                bVerticalMove = false;
                            }
                        }
                        else if (bCheckQ12)	//We should prefer the direction up.
                        {
                            row = iQ1Row;
                            bVerticalMove = true;
                        }
                        else //We should prefer the direction left.
                        {
                            col = iQ2Col;
                            bVerticalMove = false;
                        }
                    }
                    break;
                case 3:
                    {
                        int startRow = row - min_cell_distance_from_pt_sheet - 1;
                        int startCol = col - min_cell_distance_from_pt_sheet - 1;

                        int iQ2Row = GetNearestFreeRowInColumn(startRow, col, -1);
                        int iQ3Col = GetNearestFreeColInRow(startCol, row, -1);

                        //Check if not found in negative direction
                        if (iQ2Row == -1)
                        {
                            iQ2Row = GetNearestFreeRowInColumn(startRow, col - 1, -1);

                            //No free cell found... there are no free cell from here...
                            if (iQ2Row == -1)
                            {
                                if (bCheckQ12) bResult = false;
                                iQ2Row = startRow;
                            }
                        }
                        if (iQ3Col == -1)
                        {
                            iQ3Col = GetNearestFreeColInRow(startCol, row - 1, -1);

                            //No free cell found... there are no free cell from here...
                            if (iQ3Col == -1)
                            {
                                if (bCheckQ14) bResult = false;
                                iQ3Col = startCol;
                            }
                        }

                        //Both flags are true, so get the nearest cell among Q2 and Q3
                        if (bCheckQ12 && bCheckQ14)
                        {
                            int iQ2ExtraDist = startRow - iQ2Row;
                            int iQ3ExtraDist = startCol - iQ3Col;

                            if (iQ2ExtraDist < iQ3ExtraDist)
                            {
                                row = iQ2Row;
                                bVerticalMove = true;
                            }
                            else
                            {
                                col = iQ3Col;
                                bVerticalMove = false;
                            }
                        }
                        else if (bCheckQ12)	//We should prefer the direction down.
                        {
                            row = iQ2Row;
                            bVerticalMove = true;
                        }
                        else //We should prefer the direction left.
                        {
                            col = iQ3Col;
                            bVerticalMove = false;
                        }
                    }
                    break;
                case 4:
                    {
                        int startRow = row - min_cell_distance_from_pt_sheet - 1;
                        int startCol = col + min_cell_distance_from_pt_sheet + 1;

                        int iQ3Col = GetNearestFreeColInRow(startCol, row, 1);
                        int iQ4Row = GetNearestFreeRowInColumn(startRow, col, -1);

                        //Check if not found in the search direction
                        if (iQ3Col == -1)
                        {
                            iQ3Col = GetNearestFreeColInRow(startCol, row - 1, 1);

                            //No free cell found... there are no free cell from here...
                            if (iQ3Col == -1)
                            {
                                if (bCheckQ14) bResult = false;
                                iQ3Col = startCol;
                            }
                        }
                        if (iQ4Row == -1)
                        {
                            iQ4Row = GetNearestFreeRowInColumn(startRow, col + 1, -1);

                            //No free cell found... there are no free cell from here...
                            if (iQ4Row == -1)
                            {
                                if (bCheckQ12) bResult = false;
                                iQ4Row = startRow;
                            }
                        }

                        //Both flags are true, so get the nearest cell among Q3 and Q4
                        if (bCheckQ12 && bCheckQ14)
                        {
                            int iQ3ExtraDist = iQ3Col - startCol;
                            int iQ4ExtraDist = startRow - iQ4Row;

                            // Here too, a tie goes to the horizontal result.
                            if (iQ4ExtraDist < iQ3ExtraDist)
                            {
                                row = iQ4Row;
                                bVerticalMove = true;
                            }
                            else
                            {
                                col = iQ3Col;
                                bVerticalMove = false;
                            }
                        }
                        else if (bCheckQ12)	//We should prefer the direction down.
                        {
                            row = iQ4Row;
                            bVerticalMove = true;
                        }
                        else //We should prefer the direction right.
                        {
                            col = iQ3Col;
                            bVerticalMove = false;
                        }
                    }
                    break;
            } //End of switch(myQuadrant)

            //All variables have been assigned now, so calculate the point
            pt_sheet_on_free_cell = GetCellSheetPos(row, col);

            return bResult;
        }

        //Searchs for the nearest unused row in a given Column. Returns the row index if found, otherwise returns -1.
        [MethodImpl(MethodImplOptions.NoInlining)] 
        private int GetNearestFreeRowInColumn(int iFromRow, int iCol, int iDirection)
        {
            int iResult = -1;
            int row, col;

            //Make operation not to be subject of overflow/underflow exception
            row = iFromRow;
            if (row < 0) row = 0;
            if (row >= GetTotalCellMatrixRows) row = (GetTotalCellMatrixRows - 1);

            col = iCol;
            // A neighbouring column outside the grid holds no free cell.
            if (col < 0 || col >= GetTotalCellMatrixColumns) return iResult;

            if (iDirection < 0)
            {
                for (int i = row; i >= 0; i += iDirection)
                {
                    if (IsCellInUse(i, col) == false)
                    {
                        iResult = i;
                        break;
                    }
                }
            }
            else
            {
                for (int i = row; i < GetTotalCellMatrixRows; i += iDirection)
                {
                    if (IsCellInUse(i, col) == false)
                    {
                        iResult = i;
                        break;
                    }
                }
            }

            return iResult;
        }

        //Searchs for the nearest unused column in a given Row. Returns the column index if found, otherwise returns -1.
        [MethodImpl(MethodImplOptions.NoInlining)]
        private int GetNearestFreeColInRow(int iFromCol, int iRow, int iDirection)
        {
            int iResult = -1;
            int row, col;

            //Make operation not to be subject of overflow/underflow exception
            col = iFromCol;
            if (col < 0) col = 0;
            if (col >= GetTotalCellMatrixColumns) col = (GetTotalCellMatrixColumns - 1);

            row = iRow;
            // A neighbouring row outside the grid holds no free cell.
            if (row < 0 || row >= GetTotalCellMatrixRows) return iResult;

            if (iDirection < 0)
            {
                for (int i = col; i >= 0; i += iDirection)
                {
                    if (IsCellInUse(row, i) == false)
                    {
                        iResult = i;
                        break;
                    }
                }
            }
            else
            {
                for (int i = col; i < GetTotalCellMatrixColumns; i += iDirection)
                {
                    if (IsCellInUse(row, i) == false)
                    {
                        iResult = i;
                        break;
                    }
                }
            }

            return iResult;
        }

        //Gets the magnitude of a vector
        [MethodImpl(MethodImplOptions.NoInlining)] 
        private double Vector_GetMagnitude(double[] V)
        {
            return Math.Sqrt((V[0] * V[0]) + (V[1] * V[1]) + (V[2] * V[2]));
        }

        //Calculates B - A
        [MethodImpl(MethodImplOptions.NoInlining)] 
        private void Vector_Substract(double[] A, double[] B, ref double[] R)
        {
            for (int i = 0; i < 3; i++)
            {
                R[i] = (B[i] - A[i]);
            }
        }

        //Gets the unit vector of a given vector
        [MethodImpl(MethodImplOptions.NoInlining)] 
        private void Vector_GetUnitVector(double[] V, ref double[] U)
        {
            double m = Vector_GetMagnitude(V);
            // A zero vector leaves U unchanged. Callers only reach this with non-zero vectors.
            if (m == 0) return;
            for (int i = 0; i < 3; i++)
            {
                U[i] = (V[i] / m);
            }
        }

        #endregion

        //Debug only drawing:

        //Draws the cell matrix calculated.
        [MethodImpl(MethodImplOptions.NoInlining)]
        [Conditional("DEBUG")]
        public void DrawRaster()
        {
            //Get the current sheet
            // Runs only in DEBUG builds; the Conditional attribute removes calls to it elsewhere.
            // The sheet is activated by the name of the first view, which is the sheet.
            bool status = m_swDrawingDoc.ActivateSheet(((SolidWorks.Interop.sldworks.View)(m_swDrawingDoc.GetFirstView())).Name);

            //Activate sketching on the sheet
            SolidWorks.Interop.sldworks.SketchManager mySketchManager = m_swModel.SketchManager;
            // AddToDB inserts sketch entities directly, without snapping or inference, and is
            // turned off again at the end.
            mySketchManager.AddToDB = true;

            //Sketch horizontal lines
            double y = 0;
            for (int i = 0; i < m_iCellMatrixRows; ++i)
            {
                // Sketch coordinates are divided by the sheet scale, while note positions use the
                // unscaled sheet meters.
                mySketchManager.CreateLine(
                    0, y / m_dSheetScale, 0,
                    m_dSheetWidth / m_dSheetScale, y / m_dSheetScale, 0);

                m_swModel.ClearSelection2(true);
                
                //Insert the number of the row before the line!
                SolidWorks.Interop.sldworks.Note swNote = m_swModel.InsertNote(i.ToString());
                if (swNote != null)
                    ((SolidWorks.Interop.sldworks.Annotation)swNote.GetAnnotation()).SetPosition2(0, y, 0);

                y = y + m_dCellHeight;
            }

            //Sketch vertical lines
            double x = 0;
            for (int i = 0; i < m_iCellMatrixColumns; ++i)
            {
                mySketchManager.CreateLine(
                    x / m_dSheetScale, 0, 0,
                    x / m_dSheetScale, m_dSheetHeight / m_dSheetScale, 0);

                m_swModel.ClearSelection2(true);

                //Insert the number of the column before the line!
                SolidWorks.Interop.sldworks.Note swNote = m_swModel.InsertNote(i.ToString());
                if (swNote != null)
                    ((SolidWorks.Interop.sldworks.Annotation)swNote.GetAnnotation()).SetPosition2(x, 0, 0);

                x = x + m_dCellWidth;
            }

            y = 0;
            for (int i = 0; i < m_iCellMatrixRows; ++i)
            {
                x = 0;
                for (int j = 0; j < m_iCellMatrixColumns; ++j)
                {
                    if (m_bCellMatrix[i, j] == true)
                    {
                        // Each busy cell is drawn as an X made from its two diagonals.
                        mySketchManager.CreateLine(x, y, 0, (x + (m_dCellWidth / m_dSheetScale)), (y + (m_dCellHeight / m_dSheetScale)), 0);
                        mySketchManager.CreateLine(x, (y + (m_dCellHeight / m_dSheetScale)), 0, (x + (m_dCellWidth / m_dSheetScale)), y, 0);
                    }
                    x = x + (m_dCellWidth / m_dSheetScale);
                }
                y = y + (m_dCellHeight / m_dSheetScale);
            }

            //Deactive sketch manager sketching mode
            mySketchManager.AddToDB = false;
            m_swModel.ClearSelection2(true);
            m_swModel.WindowRedraw();
        }

        //Dibuja un punto
        [MethodImpl(MethodImplOptions.NoInlining)] 
        [Conditional("DEBUG")]
        public void DrawPoint(double sheet_x, double sheet_y)
        {
            //Get the current sheet
            bool status = m_swDrawingDoc.ActivateSheet(((SolidWorks.Interop.sldworks.View)(m_swDrawingDoc.GetFirstView())).Name);

            //Sketch the point
            SolidWorks.Interop.sldworks.SketchManager mySketchManager = m_swModel.SketchManager;
            mySketchManager.AddToDB = true;
            // Runs only in DEBUG builds. The point is divided by the sheet scale like the sketch
            // lines in DrawRaster.
            mySketchManager.CreatePoint((sheet_x / m_dSheetScale), (sheet_y / m_dSheetScale), 0);
            mySketchManager.AddToDB = false;
            m_swModel.ClearSelection2(true);
            m_swModel.WindowRedraw();
        }
    }
}
