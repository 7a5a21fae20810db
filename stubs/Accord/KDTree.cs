// Stands in for Accord.NET's Accord.Collections.KDTree<T>: a k-dimensional tree with Euclidean nearest-neighbour search.
using System;

namespace Accord.Collections
{
    public class KDTreeNode<T>
    {
        public double[] Position { get; internal set; }
        public T Value { get; internal set; }
        internal KDTreeNode<T> Left, Right;
        internal int Axis;
    }

    public class KDTree<T>
    {
        readonly int dimensions;
        KDTreeNode<T> root;

        public KDTree(int dimensions) { this.dimensions = dimensions; }

        public int Count { get; private set; }

        /// <summary>Inserts a point (its length must equal the tree's dimension) with its value.</summary>
        public void Add(double[] position, T value)
        {
            if (position == null || position.Length != dimensions)
                throw new ArgumentException("The point must have " + dimensions + " coordinates.", nameof(position));
            var node = new KDTreeNode<T> { Position = (double[])position.Clone(), Value = value };
            Count++;
            if (root == null) { root = node; return; }
            var cur = root;
            while (true)
            {
                bool left = position[cur.Axis] < cur.Position[cur.Axis];
                var next = left ? cur.Left : cur.Right;
                if (next == null)
                {
                    node.Axis = (cur.Axis + 1) % dimensions;
                    if (left) cur.Left = node; else cur.Right = node;
                    return;
                }
                cur = next;
            }
        }

        /// <summary>The stored point closest to position (Euclidean distance), or null for an empty tree.</summary>
        public KDTreeNode<T> Nearest(double[] position)
        {
            if (position == null || position.Length != dimensions)
                throw new ArgumentException("The point must have " + dimensions + " coordinates.", nameof(position));
            KDTreeNode<T> best = null;
            double bestD = double.PositiveInfinity;
            Search(root, position, ref best, ref bestD);
            return best;
        }

        void Search(KDTreeNode<T> node, double[] q, ref KDTreeNode<T> best, ref double bestD)
        {
            if (node == null) return;
            double d = 0;
            for (int i = 0; i < dimensions; i++) { double t = q[i] - node.Position[i]; d += t * t; }
            if (d < bestD) { bestD = d; best = node; }
            double diff = q[node.Axis] - node.Position[node.Axis];
            Search(diff < 0 ? node.Left : node.Right, q, ref best, ref bestD);
            if (diff * diff < bestD) Search(diff < 0 ? node.Right : node.Left, q, ref best, ref bestD);
        }
    }
}
