/*
 * Represents one mesh node: its index, coordinates, principal stresses P1 to P3, von Mises stress,
 * a settable Auslastung value and a SURFACE or INTERIOR type. Type-specific data lives in an
 * attached CSurfaceNodeData or CInteriorNodeData. The delegating properties return that data only
 * when the node type and the attached object agree, and otherwise fall back to null or -1.
 * CElement builds INTERIOR nodes this way and reads OffsetCoords from SURFACE nodes during its
 * nearest-node search.
 */
using System.Collections.Concurrent;


namespace DraveTra.PWSimExtender.Kernel
{
    // ====================================================== CLASS CNode ======================================================
    public class CNode
    {
        //----------------------------------------- Enumeration -----------------------------------------
        public enum NodeTypes_e
        {
            SURFACE,
            INTERIOR
        };


        // ------------------ members ------------------
        private long      nodeIndex;
        /// <summary>
        /// Coordinates are stored as three scalars and exposed as an array through Coords.
        /// </summary>
        private double    x, y, z;
        private double    p1, p2, p3;
        private double    vonMises;
        private double    dAuslastung;
        private NodeTypes_e nodeType; 

        private CSurfaceNodeData  surfaceNodeData = null;
        private CInteriorNodeData interiorNodeData = null;


        //---------------------------------- services ----------------------------------      
        public long NodeIndex
        {
            get
            {
                return nodeIndex;
            }
        }

        /// <summary>
        /// The constructor does not set this value, so it stays 0 until assigned.
        /// </summary>
        public double Auslastung
        {
            get
            {
                return dAuslastung;
            }
            set
            {
                dAuslastung = value;
            }
        }

        public NodeTypes_e NodeType
        {
            get
            {
                return nodeType;
            }
        }

        public CSurfaceNodeData SurfaceNodeData
        {
            get
            {
                return this.surfaceNodeData;
            }
        }

        public CInteriorNodeData InteriorNodeData
        {
            get
            {
                return this.interiorNodeData;
            }
        }


        public double[] Coords
        {
            get           
            {
                // A fresh array is built on each read, so changing its elements does not move the
                // node. Use the setter instead.
                return new double[] {x,y,z};
            }
            set
            {
                // The setter reads only the first three elements and needs an array of at least
                // that length.
                this.x = value[0];
                this.y = value[1];
                this.z = value[2];
            }
        }

        public double P1
        {
            get
            {
                return this.p1;
            }
        }

        public double P2
        {
            get
            {
                return this.p2;
            }
        }

        public double P3
        {
            get
            {
                return this.p3;
            }
        }

        public double VonMises
        {
            get
            {
                return this.vonMises;
            }
        }


        public double[] TensorValues
        {
            get
            {
                // The node type decides which attached data is consulted, so a SURFACE node that
                // carries only interior data still returns null.
                if (this.nodeType == NodeTypes_e.SURFACE && this.surfaceNodeData != null)
                {
                    return this.surfaceNodeData.TensorValues;
                }
                else if (this.nodeType == NodeTypes_e.INTERIOR && this.interiorNodeData != null)
                {
                    return this.interiorNodeData.TensorValues;
                }
                return null;
            }
        }

        public object[] NormalVectors
        {
            get
            {
                // Normals and offset points are exposed only for surface nodes with surface data
                // attached.
                if (this.nodeType == NodeTypes_e.SURFACE && this.surfaceNodeData != null)
                {
                    return this.surfaceNodeData.NormalVectors;
                }
                return null;
            }
        }

        public object[] OffsetCoords
        {
            get
            {
                if (this.nodeType == NodeTypes_e.SURFACE && this.surfaceNodeData != null)
                {
                    return this.surfaceNodeData.OffsetCoords;
                }
                return null;
            }
        }


        //only for interior nodes
        public long SurfaceNodeIndex
        {
            get
            {
                if (this.nodeType == NodeTypes_e.INTERIOR && this.interiorNodeData != null)
                {
                    return this.interiorNodeData.SurfaceNodeIndex;
                }
                // -1 and -1.0 mean there is no interior link. Real distances are non-negative, so
                // -1.0 cannot be mistaken for one.
                return -1;
            }
        }

        public double SurfaceNodeDistance
        {
            get
            {
                if (this.nodeType == NodeTypes_e.INTERIOR && this.interiorNodeData != null)
                {
                    return this.interiorNodeData.SurfaceNodeDistance;
                }
                return -1.0;
            }
        }


        // ------------------ constructor ------------------
        public CNode( long       nodeIndex,
                       NodeTypes_e nodeType,
                       double      x,
                       double      y,
                       double      z,
                       double      p1,
                       double      p2,
                       double      p3,
                       double      vonMises,
                       CSurfaceNodeData  surfaceNodeData  = null,
                       CInteriorNodeData interiorNodeData = null 
                     )
        {
            // Both data objects default to null. A data object that does not match nodeType is
            // stored but stays hidden from the typed properties.
            this.nodeIndex = nodeIndex;
            this.nodeType = nodeType;
            this.x = x;
            this.y = y;
            this.z = z;
            this.p1 = p1;
            this.p2 = p2;
            this.p3 = p3;
            this.vonMises = vonMises;
            this.surfaceNodeData = surfaceNodeData;
            this.interiorNodeData = interiorNodeData;
        }
    }
}
