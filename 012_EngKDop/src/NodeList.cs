/*
 * Collection of generic nodes with a linear search by stored value.
 */
using System.Collections.ObjectModel;

namespace Eng_KDop
{
    public class NodeList<T> : Collection<Node<T>>
    {
        public NodeList() : base() { }

        public NodeList(int initialSize)
        {
            // Each slot holds null, since Node<T> is a reference type.
            for (int i = 0; i < initialSize; i++)
                Items.Add(default(Node<T>));
        }

        public Node<T> FindByValue(T value)
        {
            // Returns the first match in list order, or null when none matches.
            foreach (Node<T> node in Items)
                if (node.Value.Equals(value))
                    return node;
            return null;
        }
    }
}
