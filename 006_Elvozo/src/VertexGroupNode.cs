using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media.Media3D;

/// <summary>
/// One output vertex in a list sharing a source position. SmoothingMask holds its smoothing groups
/// as bits, and TargetIndex is its index in the new position list.
/// </summary>
class VertexGroupNode
{
    public int TargetIndex;

    public Boolean IsAssigned;
    public Point3D Point;
    public UInt32 SmoothingMask;
    public VertexGroupNode Next;

    /// <summary>
    /// Reuses the first assigned node whose mask shares a bit with the value, widening that mask.
    /// If none does, it appends a node and a position. An unassigned node takes the first value.
    /// Example: adding 1, 2, then 3 leaves masks 3 and 2. Recursion depth grows with list length.
    /// Past an assigned head, a value of 0 never overlaps and always appends.
    /// </summary>
    public void AddVertex(Point3D position, UInt32 smoothingValues, List<Point3D> newPositions)
    {
        // if we have already vertex at same position but without smoothing values overlapping we can use it
        // otherwise we had to find the right vertex by existing smoothingValues

        if ((smoothingValues & SmoothingMask) == 0 && IsAssigned)
        {
            // Check next node
            if (this.Next != null)
            {
                this.Next.AddVertex(position, smoothingValues, newPositions);
            }
            else
            {
                // Add new node to the end of linked list
                this.Next = new VertexGroupNode();
                this.Next.Point = position;
                this.Next.SmoothingMask = smoothingValues;
                this.Next.IsAssigned = true;
                this.Next.TargetIndex = newPositions.Count;
                newPositions.Add(position);
            }
        }
        else
        {
            if (IsAssigned)
			{
                // Overlapping values, merge into same node
                this.SmoothingMask |= smoothingValues;
            }
            else
            {
                this.Point = position;
                this.SmoothingMask = smoothingValues;
                this.IsAssigned = true;
                this.TargetIndex = newPositions.Count;
                newPositions.Add(position);
            }
        }
    }

    /// <summary>
    /// Same as AddVertex, but also appends newTexture whenever a position is appended, so both
    /// lists keep equal length.
    /// </summary>
    public void AddVertexWithTexture(Point3D position, UInt32 smoothingValues, List<Point3D> newPositions, List<Point> newTextures, Point newTexture)
    {
        // if we have already vertex at same position but without smoothing values overlapping we can use it
        // otherwise we had to find the right vertex by existing smoothingValues

        if ((smoothingValues & SmoothingMask) == 0 && IsAssigned)
        {
            // Check next node
            if (this.Next != null)
            {
                this.Next.AddVertexWithTexture(position, smoothingValues, newPositions, newTextures, newTexture);
            }
            else
            {
                // Add new node to the end of linked list
                this.Next = new VertexGroupNode();
                this.Next.Point = position;
                this.Next.SmoothingMask = smoothingValues;
                this.Next.IsAssigned = true;
                this.Next.TargetIndex = newPositions.Count;
                newPositions.Add(position);
                if (newTextures != null)
                {
                    newTextures.Add(newTexture);
                }
            }
        }
        else
        {
            if (IsAssigned)
			{
                // Overlapping values, merge into same node
                this.SmoothingMask |= smoothingValues;
            }
            else
            {
                this.Point = position;
                this.SmoothingMask = smoothingValues;
                this.IsAssigned = true;
                this.TargetIndex = newPositions.Count;
                newPositions.Add(position);
                if (newTextures != null)
                {
                    newTextures.Add(newTexture);
                }
            }
        }
    }

    /// <summary>
    /// Returns the first node sharing a bit with the value, or the last node when none does, so a
    /// lookup always yields a node.
    /// </summary>
    public VertexGroupNode FindNode(UInt32 smoothingValues)
    {
        if ((SmoothingMask & smoothingValues) != 0 || this.Next == null)
            return this;

        return this.Next.FindNode(smoothingValues);
    }

    public int GetTargetIndex(UInt32 smoothingValues)
    {
        return FindNode(smoothingValues).TargetIndex;
    }

    // Removes following nodes whose smoothing groups overlap the smoothing groups of this node
    public void PruneOverlapping()
    {
        var currentNode = this.Next;
        var previousNode = this;

        while (currentNode != null)
        {
            // Compares only against this node's mask, not later nodes against each other. Removed
            // nodes' positions stay in the output list.
            if ((currentNode.SmoothingMask & SmoothingMask) != 0)
            {
                previousNode.Next = currentNode.Next;
                currentNode = currentNode.Next;
            }
            else
            {
                previousNode = currentNode;
                currentNode = currentNode.Next;
            }
        }
    }
}
