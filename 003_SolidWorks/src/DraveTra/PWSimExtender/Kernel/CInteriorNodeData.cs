/*
 * Holds the link data for an interior node: the surface node it was matched to, its distance from
 * that node, and optional tensor values. CElement creates one for each nearest-node candidate, and
 * CNode exposes these fields only when its type is INTERIOR. The fields are private and can only
 * be set through the constructor.
 */
using System.Collections.Concurrent;


namespace DraveTra.PWSimExtender.Kernel
{
    // ====================================================== CLASS CInteriorNodeData ======================================================
    public class CInteriorNodeData
    {

        // ------------------ members ------------------
        private double[] tensorValues      = null;
        /// <summary>
        /// -1 is the same sentinel that CNode.SurfaceNodeIndex returns for nodes without interior
        /// data.
        /// </summary>
        private long     surfaceNodeIndex  = -1;
        private double   surfaceNodeDistance = -1.0;

        //---------------------------------- services ----------------------------------
        public double[] TensorValues
        {
            get
            {
                return this.tensorValues;
            }
        }

        public long SurfaceNodeIndex
        {
            get
            {
                return this.surfaceNodeIndex;
            }
        }

        public double SurfaceNodeDistance
        {
            get
            {
                return this.surfaceNodeDistance;
            }
        }


        // ------------------ constructor ------------------
        public CInteriorNodeData(double[] tensorValues, long surfaceNodeIndex, double surfaceNodeDistance)
        {
            this.tensorValues = tensorValues;
            this.surfaceNodeIndex = surfaceNodeIndex;
            this.surfaceNodeDistance = surfaceNodeDistance;
        }
    }
}
