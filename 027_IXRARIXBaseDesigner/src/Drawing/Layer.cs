/*
 * Models a tree of drawing layers in which each child's effective color and edit mode are resolved
 * on every read through Parent, which AddChild sets. The ColorMode, Mode and Color getters recurse
 * up the parent chain. Mode and Color also update ParentModeLock and ParentColorLock as a side
 * effect, so those flags only match the tree after the matching property is read.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace IXRARIX.BaseDesigner.Drawing
{
    public class Layer
    {
        public enum ColorModes
        {
            ByEntity = 0,
            ByLayer = 1
        }

        public enum Modes
        {
            Editable = 0,
            Locked = 1,
            Hidden = 2,
            ByLayer = 3
        }

        private ColorModes colormode;
        private Modes mode;
        public bool ParentColorLock;
        public bool ParentModeLock;
        private Color color; 
        public Layer Parent; 

        List<Layer> Children;

        public Layer(int id, string name, Color? c=null, ColorModes colorMode = ColorModes.ByLayer, Modes mode = Modes.Editable, bool systemLayer=false)
        {
            ID = id;
            Name = name;
            IsSystemLayer = systemLayer;
            this.color = c ?? Color.Black;
            ColorMode = colorMode;
            Mode = mode;
            Children = new List<Layer>();
        }

        /// <summary>
        /// Leaves ID, Name and the modes at their defaults, and only makes sure Children is
        /// non-null so HasChildren and Descendants don't fail.
        /// </summary>
        private Layer()
        {
            Children = new List<Layer>();
        }

        public int ID { get; private set; }
        public string Name { get; set; }
        public string FullName { get; set; }
        public bool IsSystemLayer { get; private set; }

        public ColorModes ColorMode
        {
            get
            {
                if (Parent != null)
                {
                    
                    // A ByEntity parent lets the child keep its own setting; any other value
                    // propagates down. For example, a grandparent at ByLayer over a parent stored
                    // as ByEntity makes both parent and child report ByLayer.
                    if(Parent.ColorMode==ColorModes.ByEntity)
                    {
                        return this.colormode;
                    }
                    else
                    {
                        return this.Parent.ColorMode;
                    }
                }
                else
                {
                    return this.colormode;
                }
            }
            set { colormode = value; }
        }

        public Modes Mode
        {
            get
            {
                if (Parent != null)
                {
                    if(Parent.Mode==Modes.ByLayer)
                    {
                        ParentModeLock = false;
                        // A leaf left at ByLayer has nothing below it to defer to, so it reports
                        // Editable.
                        if (!this.HasChildren && mode == Modes.ByLayer)
                        { return Modes.Editable; }
                        else
                        {
                            return this.mode;
                        }
                    }
                    else if (Parent.Mode == Modes.Editable)
                    {
                        ParentModeLock = true;
                        // Returns the parent's stored field, not its resolved Mode, so a child
                        // stored as Hidden or Locked under an Editable parent reports the parent's
                        // own setting.
                        return this.Parent.mode;
                    }
                    else if (Parent.Mode == Modes.Locked && mode == Modes.Hidden)
                    {
                        ParentModeLock = true;
                        return mode;
                    }
                    else
                    {
                        ParentModeLock = true;
                        return Parent.Mode;
                    }
                }
                else
                {
                    if (!this.HasChildren && mode == Modes.ByLayer)
                    { return Modes.Editable; }
                    else
                    {
                        return mode;
                    }
                }
            }
            set { mode = value; }
        }

        public Color Color
        {
            get
            {
                if (Parent != null)
                {
                    // A ByEntity parent lets the child use its own color. Otherwise the parent's
                    // resolved color is used, recursing until a layer whose parent is ByEntity, or
                    // the root, supplies its stored color.
                    if (Parent.ColorMode == ColorModes.ByEntity)
                    {
                        ParentColorLock = false;
                        return color;
                    }
                    else
                    {
                        ParentColorLock = true;
                        return Parent.Color;
                    }
                }
                else
                {
                    return color;
                }
            }
            set { color = value; }
        }

        public bool HasChildren
        {
            get
            {
                return (Children != null) && (Children.Count > 0);
            }
        }

        public void AddChild(Layer child)
        {
            Children.Add(child);
            // There is no check for an existing parent or a duplicate, so adding the same layer
            // twice lists it twice.
            child.Parent = this;
        }

        public void RemoveChild(Layer child)
        {
            Children.Remove(child);
        }

        public List<Layer> GetChildren
        {
            get
            {
                return this.Children;
            }
        }

        public IEnumerable<Layer> Descendants
        {
            // depth-first iteration over all of the descendants 
            // (chilkd, grand children, etc) of this layer
            get
            {
                // Starts with this layer, so the sequence yields the layer itself before its
                // descendants.
                var stack = new Stack<Layer>(new[] { this });
                while (stack.Count > 0)
                {
                    var current = stack.Pop();
                    yield return current;
                    // Children are pushed in reverse so they pop in list order: A with children B
                    // and C, where B has child D, yields A, B, D, C.
                    for (int i = current.Children.Count() - 1; i >= 0; --i)
                        stack.Push(current.Children[i]);
                }
            }
        }
    }

}
