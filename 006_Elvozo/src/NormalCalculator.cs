/*
 * Rebuilds a mesh's vertex lists in three ways: splitting shared corners by smoothing group,
 * welding corners that are exactly equal, and giving every triangle corner its own vertex. Each
 * method reads its lists from meshNode.Geometry, builds replacement lists, and assigns them back
 * only after its loops finish. It checks meshNode.IsProcessed after each triangle or vertex and
 * returns at once when that is set, leaving the geometry lists as they were.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media.Media3D;
using System.Xml.Serialization;

using Elvozo.File3ds;
using System.Windows.Media;


/// <summary>
/// Rebuilds the vertices so shading follows the per-triangle smoothing masks in meshNode.SmoothingGroups.
/// Corners share a vertex only when their position (and texture coordinate) match exactly and their
/// masks share a bit. Each method writes into meshNode.Geometry and also hands that object back
/// through the ref argument.
/// </summary>
static class NormalCalculator
{
    public static void SplitBySmoothingGroups(MeshNode meshNode, ref OptimizedMeshGeometry3D meshGeometry)
    {
        List<Point> editTextureCoordinates = null;
        meshGeometry = meshNode.Geometry;

        List<uint> smoothingValues    = meshNode.SmoothingGroups;
        List<int>  triangleIndices    = meshGeometry.TriangleIndices;
        List<Point3D> positionsList   = meshGeometry.Positions;
        List<Point> textureCoordinates = meshGeometry.TextureCoordinates;

        if (triangleIndices == null || triangleIndices.Count == 0)
            return;

        // Works on a copy, so the geometry's own index list stays untouched if the method returns
        // early.
        triangleIndices = new List<int>(triangleIndices);
        int numberOfPositions = positionsList.Count;
        List<Point3D> newPositions       = new List<Point3D>(numberOfPositions);

        // Keys are VertexKey objects when texture coordinates exist and boxed Point3D values
        // otherwise, so lookup depends on exact equality of the coordinates.
        var sharedVertices = new Dictionary<object, int>();

        // Maps each original vertex index to a representative original index that all corners with
        // the same key share; -1 means the vertex has not been seen yet.
        int[] usedVerticesMap = new int[numberOfPositions];
        if (textureCoordinates != null)
            editTextureCoordinates = new List<Point>(textureCoordinates.Count);

        for (int i = 0; i < numberOfPositions; i++)
            usedVerticesMap[i] = -1;

        var numberOfTriangles = triangleIndices.Count / 3;

        // Indexed by representative index; each slot holds a chain of nodes, one for each set of
        // overlapping masks, and each node owns its own index into newPositions.
        VertexGroupNode[] edgeVertices = new VertexGroupNode[numberOfPositions];

        for (int i = 0; i < numberOfTriangles; i++)
        {
            uint smoothingValue;
            // Triangles that have no mask entry are treated as mask 0.
            if (smoothingValues == null || i >= smoothingValues.Count)
                smoothingValue = 0; // make continues
            else
                smoothingValue = smoothingValues[i];

            for (int j = 0; j < 3; j++)
            {
                var triangleIndex = i * 3 + j;
                var vertexIndex = triangleIndices[triangleIndex];

                var currentPosition = positionsList[vertexIndex];

                // Mask-0 triangles get a fresh vertex for every corner, so they never share smooth
                // shading with their neighbours, and their indices are final right away.
                if (smoothingValue == 0)
                {
                    newPositions.Add(currentPosition);
                    int newVertexIndex = newPositions.Count - 1;
                    triangleIndices[triangleIndex] = newVertexIndex;

                    if (editTextureCoordinates != null && textureCoordinates.Count > 0)
                        editTextureCoordinates.Add(textureCoordinates[vertexIndex]);
                }
                else
                {
                    // Smoothed corners keep their original index in triangleIndices for now; the
                    // second pass replaces it once every mask at this position is known.
                    int newPositionIndex = usedVerticesMap[vertexIndex];
                    if (newPositionIndex == -1)
                    {
                        // work around: when a shared vertex does not exist, we use its own
                        // the result is that this is still one continuous surface

                        object vertexKey;

                        if (textureCoordinates != null)
                        {
                            vertexKey = new VertexKey()
                            {
                                Position = currentPosition,
                                TextureCoordinate = textureCoordinates[vertexIndex]
                            };
                        }
                        else
                        {
                            vertexKey = currentPosition;
                        }


                        if (!sharedVertices.TryGetValue(vertexKey, out newPositionIndex))
                        {
                            // Example: if positions 4 and 9 are equal and 4 is met first, both map
                            // to 4 and share the chain in edgeVertices[4].
                            newPositionIndex = vertexIndex;
                            sharedVertices.Add(vertexKey, newPositionIndex); // Add original index, used for all vertices at the same position
                        }

                        usedVerticesMap[vertexIndex] = newPositionIndex;
                    }

                    var currentEdgeVertex = edgeVertices[newPositionIndex];
                    if (currentEdgeVertex == null)
                    {
                        currentEdgeVertex = new VertexGroupNode();
                        currentEdgeVertex.TargetIndex = -1;
                        edgeVertices[newPositionIndex] = currentEdgeVertex;
                    }

                    // The mask joins the first node in the chain that is unassigned or shares a
                    // bit with it, widening that node's mask; if no node does, a new node is
                    // appended and its position is added to newPositions.
                    if (editTextureCoordinates != null)
                        currentEdgeVertex.AddVertexWithTexture(currentPosition, smoothingValue, newPositions, editTextureCoordinates, textureCoordinates[vertexIndex]);
                    else
                        currentEdgeVertex.AddVertex(currentPosition, smoothingValue, newPositions);
                }
            }

            if (meshNode.IsProcessed)
                return;
        }

        // With no masks at all, every triangle was already handled as mask 0 above, so there is
        // nothing left to resolve.
        if (smoothingValues != null && smoothingValues.Count > 0)
        {
            // Second pass on smoothing
            for (int i = 0; i < numberOfTriangles; i++)
            {
                var smoothingValue = i < smoothingValues.Count ? smoothingValues[i] : 0u;
                if (smoothingValue == 0)
                    continue; // already done

                for (int j = 0; j < 3; j++)
                {
                    int newTriangleIndex = i * 3 + j;
                    var oldVertexIndex = triangleIndices[newTriangleIndex];
                    var usedVertexIndex = usedVerticesMap[oldVertexIndex];

                    var currentEdgeVertex = edgeVertices[usedVertexIndex];
                    // Merging can widen the head's mask until it overlaps nodes appended earlier,
                    // and pruning drops those nodes so their masks resolve to the head. Example:
                    // masks 1, 2 and 3 at one position create a head with 1 and append a node with
                    // 2; then 3 overlaps the head and widens it to 3, pruning removes the node
                    // with 2, and all three triangles share the head's vertex.
                    currentEdgeVertex.PruneOverlapping();

                    // Picks the first node whose mask shares a bit with this triangle's mask, or
                    // the last node when none does.
                    var usedVertexNewIndex = currentEdgeVertex.GetTargetIndex(smoothingValue);
                    triangleIndices[newTriangleIndex] = usedVertexNewIndex;
                }

                if (meshNode.IsProcessed)
                    return;
            }
        }

        // Set new data
        meshGeometry.Positions = newPositions;
        meshGeometry.TriangleIndices = triangleIndices;
        // TextureCoordinates stays null when the mesh had none.
        meshGeometry.TextureCoordinates = editTextureCoordinates;
    }

    public static void WeldVertices(MeshNode meshNode, ref OptimizedMeshGeometry3D meshGeometry)
    {
        List<Point> textureCoordinatesEdit = null;
        meshGeometry = meshNode.Geometry;

        List<int> triangleIndices     = meshGeometry.TriangleIndices;
        List<Point3D> positionsList    = meshGeometry.Positions;
        List<Point> textureCoordinates = meshGeometry.TextureCoordinates;

        if (triangleIndices == null || triangleIndices.Count == 0)
            return;

        int numberOfVertices = positionsList.Count;

        List<Point3D> editPositions = new List<Point3D>(numberOfVertices);
        List<int>     editTriangleIndices = new List<int>(triangleIndices.Count);

        if (textureCoordinates != null)
            textureCoordinatesEdit = new List<Point>(textureCoordinates.Count);

        int numberOfTriangleIndices = triangleIndices.Count;

        // Maps each original vertex to its index in the welded lists.
        int[] vertexIndexMap = new int[meshGeometry.Positions.Count];
        var sharedVertices = new Dictionary<object, int>(numberOfVertices);

        int newPositionsCount = 0;

        for (int i = 0; i < numberOfVertices; i++)
        {
            var currentPosition = positionsList[i];

            object vertexKey;

            if (textureCoordinates != null)
            {
                // Corners at one position but with different texture coordinates stay separate,
                // which keeps texture seams intact.
                vertexKey = new VertexKey() { Position = currentPosition, TextureCoordinate = textureCoordinates[i] };
            }
            else
            {
                vertexKey = currentPosition;
            }


            // On a miss, TryGetValue writes 0 into the slot, and the line below overwrites it with
            // the new index.
            if (!sharedVertices.TryGetValue(vertexKey, out vertexIndexMap[i]))
            {
                // The first occurrence wins and keeps its order: positions A, B, A become A, B,
                // with the map 0, 1, 0.
                sharedVertices.Add(vertexKey, newPositionsCount);
                vertexIndexMap[i] = newPositionsCount;
                newPositionsCount++;

                editPositions.Add(currentPosition);

                if (textureCoordinatesEdit != null)
                    textureCoordinatesEdit.Add(textureCoordinates[i]);
            }

            if (meshNode.IsProcessed)
                return;
        }

        // Triangles keep their order and winding; only their indices are remapped.
        for (int i = 0; i < numberOfTriangleIndices; i++)
            editTriangleIndices.Add(vertexIndexMap[triangleIndices[i]]);

        // Set new data
        meshGeometry.Positions = editPositions;
        meshGeometry.TriangleIndices = editTriangleIndices;
        meshGeometry.TextureCoordinates = textureCoordinatesEdit;
    }


    public static void ExpandTriangles(MeshNode meshNode, ref OptimizedMeshGeometry3D meshGeometry)
    {
        meshGeometry = meshNode.Geometry;

        List<Point>   editTextureCoordinates = null;
        List<int>     triangleIndices        = meshGeometry.TriangleIndices;
        List<Point3D> positionsList          = meshGeometry.Positions;
        List<Point>   textureCoordinates     = meshGeometry.TextureCoordinates;

        if (triangleIndices == null || triangleIndices.Count == 0)
            return;

        List<Point3D> editPositions = new List<Point3D>();
        List<int>     editTriangleIndices = new List<int>();

        if (textureCoordinates != null)
            editTextureCoordinates = new List<Point>();

        // Each index becomes its own vertex, and the indices become 0, 1, 2 and so on; indices 0,
        // 1, 2, 2, 1, 3 produce six positions, with vertices 1 and 2 each appearing twice.
        for (int i = 0; i < triangleIndices.Count; i++)
        {
            var triangleIndex = triangleIndices[i];
            editPositions.Add(positionsList[triangleIndex]);
            if (editTextureCoordinates != null)
                editTextureCoordinates.Add(textureCoordinates[triangleIndex]);

            editTriangleIndices.Add(i);

            if (meshNode.IsProcessed)
                return;
        }

        // Set new data
        meshGeometry.Positions = editPositions;
        meshGeometry.TriangleIndices = editTriangleIndices;
        meshGeometry.TextureCoordinates = editTextureCoordinates;
    }

    /// <summary>
    /// Pairs a position with its texture coordinate, so both must match exactly for two corners to
    /// count as the same vertex.
    /// </summary>
    private class VertexKey
    {
        public Point3D Position;
        public Point TextureCoordinate;

        public override bool Equals(object obj)
        {
            var other = obj as VertexKey;
            return other != null && Position.Equals(other.Position) && TextureCoordinate.Equals(other.TextureCoordinate);
        }

        public override int GetHashCode()
        {
            // XOR of the two hashes; equal keys always hash alike, which is all the dictionary
            // needs.
            return Position.GetHashCode() ^ TextureCoordinate.GetHashCode();
        }
    }
}
