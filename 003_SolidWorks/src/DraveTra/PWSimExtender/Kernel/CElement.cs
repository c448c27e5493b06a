/*
 * Holds one mesh element's surface and interior node sets and, for each of its surface nodes,
 * finds the nearest solid-mesh node that is not itself a surface node.
 * FindNearestNodeForSurfaceNode walks every surface node and tests each of its precomputed offset
 * points against every eligible solid node. It keeps the closest match as a new INTERIOR CNode
 * that carries stress values read from dictStressValues. Results collect in a dictionary keyed by
 * surface node index, which callers read through NearestNodeForSurfaceNode. Offset points must
 * already exist on each surface node, so CSurfaceNodeData.CalcOffsetCoords has to run before the
 * search.
 */
using System;
using System.Collections.Generic;
using System.Collections.Concurrent;
using SolidWorks.Interop.sldworks;


namespace DraveTra.PWSimExtender.Kernel
{
    // ====================================================== CLASS CElement ======================================================
    public class CElement
    {
        //----------------------------------------- Enumeration -----------------------------------------
        public enum ElementTypes_e
        {
            SURFACE,
            INTERIOR
        };

        //----------------------------------------- Enumeration -----------------------------------------
        public enum MeshTypes_e
        {
            SHELL_MESH_TOP_FACES,
            SHELL_MESH_BOTTOM_FACES,
            /// <summary>
            /// SOLID_MESH is pinned to -1, while the two shell values take the defaults 0 and 1.
            /// </summary>
            SOLID_MESH = -1
        };


        // ------------------ members ------------------
        private long elementIndex;
        private ElementTypes_e elementType;

        private MeshTypes_e meshType;

        /// <summary>
        /// Both node sets come from the constructor and can be replaced through their setters. The
        /// search reads only surfaceNodes, so it must not be null when
        /// FindNearestNodeForSurfaceNode runs.
        /// </summary>
        private ConcurrentDictionary<long, CNode> surfaceNodes = null;
        private ConcurrentDictionary<long, CNode> interiorNodes = null;

        /// <summary>
        /// FindNearestNodeForSurfaceNode fills this with one entry per surface node index. The
        /// value is null for a surface node that found no eligible candidate.
        /// </summary>
        private ConcurrentDictionary<long, CNode> dictNearestNodeForSurfaceNode = new ConcurrentDictionary<long, CNode>();

        //---------------------------------- services ----------------------------------      
        public long ElementIndex
        {
            get
            {
                return this.elementIndex;
            }
        }

        public ElementTypes_e ElementType
        {
            get
            {
                return this.elementType;
            }
        }

        public MeshTypes_e MeshType
        {
            get
            {
                return this.meshType;
            }
        }



        public ConcurrentDictionary<long, CNode> SurfaceNodes
        {
            get
            {
                return surfaceNodes;
            }
            set
            {
                this.surfaceNodes = value;
            }
        }

        public ConcurrentDictionary<long, CNode> InteriorNodes
        {
            get
            {
                return this.interiorNodes;
            }
            set
            {
                this.interiorNodes = value;
            }
        }

        /// <summary>
        /// Replacing this dictionary through the setter discards earlier search results, and later
        /// searches add into the new instance.
        /// </summary>
        public ConcurrentDictionary<long, CNode> NearestNodeForSurfaceNode
        {
            get
            {
                return this.dictNearestNodeForSurfaceNode;
            }
            set
            {
                this.dictNearestNodeForSurfaceNode = value;
            }
        }


        // ------------------ constructor ------------------
        public CElement(long elementIndex,
                        ElementTypes_e elementType,
                        MeshTypes_e meshType,
                        ConcurrentDictionary<long, CNode> surfaceNodes,
                        ConcurrentDictionary<long, CNode> interiorNodes
                       )
        {
            this.elementIndex = elementIndex;
            this.elementType = elementType;
            this.meshType = meshType;
            this.surfaceNodes = surfaceNodes;
            this.interiorNodes = interiorNodes;
        }


        // ------------------ member functions ------------------  
        public void FindNearestNodeForSurfaceNode(object cwMesh, double Delta_S, object nodesSolid, ConcurrentDictionary<long, CNode> solidNodes, ConcurrentDictionary<long, CNode> dictSurfaceNodes, ConcurrentDictionary<long, CNode> dictInteriorNodes, ConcurrentDictionary<string, object[]> dictStressValues, ModelDoc2 swModel)
        {
            // The solid node list is cast here but never read below; only the node's precomputed
            // OffsetCoords drive the search.
            object[] solidNodeList = (object[])nodesSolid;

            // loop over all surface nodes
            foreach (KeyValuePair<long, CNode> nodes in surfaceNodes)
            {
                long surfaceNodeIndex = nodes.Key;
                CNode surfaceNode = nodes.Value;
                // Best candidate so far for this surface node. It is reset for each surface node,
                // so a match never carries over to the next one.
                CNode interiorNode = null;

                // loop over all solid nodes
                foreach (KeyValuePair<long, CNode> solidNodePair in solidNodes)
                {
                    long solidNodeIndex = solidNodePair.Key;

                    // A solid node is eligible only if it is not the surface node itself and is
                    // not listed in dictSurfaceNodes, so the match always lies off the surface.
                    if (solidNodeIndex != surfaceNode.NodeIndex && !dictSurfaceNodes.ContainsKey(solidNodeIndex))
                    {
                        // Every offset point of the surface node is tried, so the winner is the
                        // solid node closest to any one of them. This requires the surface node to
                        // be SURFACE type with offsets already computed, because OffsetCoords is
                        // null otherwise.
                        foreach (double[] surfaceOffsetPoint in surfaceNode.OffsetCoords)
                        {
                            // The search makes one distance evaluation for each combination of
                            // surface node, solid node and offset point, for example 100 × 10,000
                            // × 2 = 2,000,000. Coords builds a new array on each read.
                            double[] interiorCoords = solidNodes[solidNodeIndex].Coords;

                            double X_Int = interiorCoords[0];
                            double Y_Int = interiorCoords[1];
                            double Z_Int = interiorCoords[2];

                            double X_OFF = surfaceOffsetPoint[0];
                            double Y_OFF = surfaceOffsetPoint[1];
                            double Z_OFF = surfaceOffsetPoint[2];

                            double deltaX = X_OFF - X_Int;
                            double deltaY = Y_OFF - Y_Int;
                            double deltaZ = Z_OFF - Z_Int;
                            // Euclidean distance from the offset point to the solid node. For
                            // example, offset (1,2,2) and node (0,0,0) give sqrt(1+4+4) = 3.
                            double dDistance = Math.Sqrt(Math.Pow(deltaX, 2) + Math.Pow(deltaY, 2) + Math.Pow(deltaZ, 2));

                            object[] stressValues = null;

                            // Stress rows are keyed by the solid node index as a string.
                            if (dictStressValues.ContainsKey(solidNodeIndex.ToString()))
                            {
                                dictStressValues.TryGetValue(solidNodeIndex.ToString(), out stressValues);
                            }


                            if (interiorNode == null)
                            {
                                // Indices 7 to 10 of the stress row fill P1, P2, P3 and von Mises,
                                // so every eligible solid node needs a row with at least 11
                                // entries. Tensor values stay null, and the distance stored here
                                // is what later comparisons read back through SurfaceNodeDistance.
                                interiorNode = new CNode(
                                                        solidNodeIndex,
                                                        CNode.NodeTypes_e.INTERIOR,
                                                        X_Int,
                                                        Y_Int,
                                                        Z_Int,
                                                        Convert.ToDouble(stressValues[7]),
                                                        Convert.ToDouble(stressValues[8]),
                                                        Convert.ToDouble(stressValues[9]),
                                                        Convert.ToDouble(stressValues[10]),
                                                        null,
                                                        new CInteriorNodeData(
                                                                                null,
                                                                                surfaceNode.NodeIndex,
                                                                                dDistance
                                                                             )
                                                         );
                            }
                            else
                            {
                                // Strict less-than keeps the earlier candidate on a tie, so among
                                // equally near nodes the one reached first in dictionary
                                // enumeration wins. For example, with a current best of 3.0, a new
                                // distance of 2.5 replaces it but another 3.0 does not.
                                if (dDistance < interiorNode.SurfaceNodeDistance)
                                {
                                    interiorNode = new CNode(
                                                            solidNodeIndex,
                                                            CNode.NodeTypes_e.INTERIOR,
                                                            X_Int,
                                                            Y_Int,
                                                            Z_Int,
                                                            Convert.ToDouble(stressValues[7]),
                                                            Convert.ToDouble(stressValues[8]),
                                                            Convert.ToDouble(stressValues[9]),
                                                            Convert.ToDouble(stressValues[10]),
                                                            null,
                                                            new CInteriorNodeData(
                                                                                    null,
                                                                                    surfaceNode.NodeIndex,
                                                                                    dDistance
                                                                                 )
                                                            );
                                }
                            }
                        }
                    }
                }

                // TryAdd does not overwrite. If this surface node index is already stored from an
                // earlier call, the first result is kept and this one is dropped. The stored value
                // may be null.
                dictNearestNodeForSurfaceNode.TryAdd(surfaceNode.NodeIndex, interiorNode);
            }
        }
    }
}
