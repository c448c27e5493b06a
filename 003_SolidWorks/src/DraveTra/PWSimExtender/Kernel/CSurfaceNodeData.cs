/*
 * Holds a surface node's tensor values, its normal vectors and the offset points derived from
 * them. CalcOffsetCoords moves the node's position along each normal by Delta_S / 1000 and stores
 * one point per normal. CElement later compares these points against solid nodes to find the
 * nearest interior node.
 */
using System.Collections.Concurrent;


namespace DraveTra.PWSimExtender.Kernel
{
    // ====================================================== CLASS CSurfaceNodeData ======================================================
    public class CSurfaceNodeData
    {
        // ------------------ members ------------------
        private double[] tensorValues = null;
        private object[] normalVectors = null;
        /// <summary>
        /// This stays null until CalcOffsetCoords runs. Each call replaces it with a new array the
        /// same length as normalVectors.
        /// </summary>
        object[] arrOffsetCoords;

        //---------------------------------- services ----------------------------------
        public double[] TensorValues
        {
            get
            {
                return this.tensorValues;
            }
        }

        public object[] NormalVectors
        {
            get
            {
                return this.normalVectors;
            }
        }

        public object[] OffsetCoords
        {
            get
            {
                return this.arrOffsetCoords;
            }
        }


        // ------------------ constructor ------------------
        public CSurfaceNodeData(double[] tensorValues, object[] normalVectors)
        {
            this.tensorValues = tensorValues;
            this.normalVectors = normalVectors;
        }


        // ------------------ member functions ------------------
        public void CalcOffsetCoords(ref CNode node, double Delta_S)
        {
            arrOffsetCoords = new object[normalVectors.Length];

            for (int i = 0; i < normalVectors.Length; i++)
            {
                // Each normal must be a double[] with at least three components. An empty normals
                // array yields no offset points, and the surface node then gets no match in the
                // nearest-node search.
                double[] normalVec = (double[])normalVectors[i];

                double[] offsetPoint = new double[3];
                // For example, Delta_S 2, a node at (10,0,0) and normal (0,0,1) give the offset
                // point (10,0,0.002).
                offsetPoint[0] = node.Coords[0] + (Delta_S / 1000.0) * normalVec[0];
                offsetPoint[1] = node.Coords[1] + (Delta_S / 1000.0) * normalVec[1];
                offsetPoint[2] = node.Coords[2] + (Delta_S / 1000.0) * normalVec[2];

                arrOffsetCoords[i] = offsetPoint;
            }
        }
    }
}
