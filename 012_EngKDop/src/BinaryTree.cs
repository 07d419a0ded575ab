namespace Eng_KDop
{
    /// <summary>
    /// A tree node holding one value.
    /// </summary>
    public class Node<T>
    {
        public Node(T value)
        {
            Value = value;
        }

        public T Value { get; set; }
    }

    /// <summary>
    /// A node with a left and a right child; both are null for a leaf.
    /// </summary>
    public class BinaryTreeNode<T> : Node<T>
    {
        public BinaryTreeNode(T value) : base(value) { }

        public BinaryTreeNode<T> Left { get; set; }

        public BinaryTreeNode<T> Right { get; set; }
    }

    /// <summary>
    /// A binary tree reached through its root node.
    /// </summary>
    public class BinaryTree<T>
    {
        public BinaryTreeNode<T> Root { get; set; }
    }
}
