// A stand-in for the ClipperLib polygon clipping engine (not in the tree and not served), written from
// the calls in 010_ClipperLibrary; the clipping itself is handed on to the served Clipper2 package.
// It is compiled into 010's project, because its Clipper takes the ClipType / PolyType / PolyFillType
// enums that 010's ClipperUtils.cs declares in namespace ClipperLibrary.
using System.Collections.Generic;
using System.Linq;
using C2 = Clipper2Lib;
using ClipType = ClipperLibrary.ClipType;
using PolyFillType = ClipperLibrary.PolyFillType;
using PolyType = ClipperLibrary.PolyType;

namespace ClipperLib
{
    public struct IntPoint
    {
        public long X;
        public long Y;

        public IntPoint(long x, long y)
        {
            X = x;
            Y = y;
        }
    }

    /// <summary>One contour of a result and the contours nested in it; open result paths have IsOpen set.</summary>
    public class PolyNode
    {
        public List<IntPoint> Contour { get; } = new List<IntPoint>();
        public List<PolyNode> Childs { get; } = new List<PolyNode>();
        public bool IsOpen { get; private set; }

        internal PolyNode AddChild(C2.Path64 path, bool isOpen)
        {
            var child = new PolyNode { IsOpen = isOpen };
            child.Contour.AddRange(path.Select(p => new IntPoint(p.X, p.Y)));
            Childs.Add(child);
            return child;
        }

        internal void AddChildren(C2.PolyPath64 source)
        {
            for (int i = 0; i < source.Count; i++)
                AddChild(source[i].Polygon, false).AddChildren(source[i]);
        }
    }

    /// <summary>The root of a result: holds no contour itself.</summary>
    public class PolyTree : PolyNode
    {
    }

    public class Clipper
    {
        private readonly int initOptions;
        private readonly List<(List<IntPoint> Path, PolyType Type, bool Closed)> paths = new List<(List<IntPoint>, PolyType, bool)>();

        /// <summary>InitOption bits: 1 reverses the solution, 4 keeps collinear points.</summary>
        public Clipper(int InitOption = 0)
        {
            initOptions = InitOption;
        }

        public bool AddPath(List<IntPoint> pg, PolyType polyType, bool Closed)
        {
            paths.Add((pg, polyType, Closed));
            return true;
        }

        public virtual void Clear()
        {
            paths.Clear();
        }

        /// <summary>Clips the added paths; closed results go into the tree as nested contours, open ones as open children of the root.</summary>
        public bool Execute(ClipType clipType, PolyTree polytree, PolyFillType subjFillType, PolyFillType clipFillType)
        {
            var subjects = new C2.Paths64();
            var openSubjects = new C2.Paths64();
            var clips = new C2.Paths64();
            foreach (var p in paths)
            {
                var path = new C2.Path64(p.Path.Select(pt => new C2.Point64(pt.X, pt.Y)));
                if (p.Type == PolyType.ptClip) clips.Add(path);
                else if (p.Closed) subjects.Add(path);
                else openSubjects.Add(path);
            }

            // Clipper2 takes one fill rule for both sides, so the clip side is first resolved with its own rule.
            if (clipFillType != subjFillType && clips.Count > 0)
                clips = C2.Clipper.Union(clips, ToFillRule(clipFillType));

            var clipper = new C2.Clipper64
            {
                ReverseSolution = (initOptions & 1) != 0,
                PreserveCollinear = (initOptions & 4) != 0
            };
            clipper.AddSubject(subjects);
            clipper.AddOpenSubject(openSubjects);
            clipper.AddClip(clips);

            var tree = new C2.PolyTree64();
            var openResult = new C2.Paths64();
            bool ok = clipper.Execute(ToClipType(clipType), ToFillRule(subjFillType), tree, openResult);

            polytree.Childs.Clear();
            polytree.AddChildren(tree);
            foreach (var path in openResult)
                polytree.AddChild(path, true);
            return ok;
        }

        private static C2.ClipType ToClipType(ClipType clipType)
        {
            switch (clipType)
            {
                case ClipType.ctIntersection: return C2.ClipType.Intersection;
                case ClipType.ctUnion: return C2.ClipType.Union;
                case ClipType.ctDifference: return C2.ClipType.Difference;
                default: return C2.ClipType.Xor;
            }
        }

        private static C2.FillRule ToFillRule(PolyFillType fillType)
        {
            switch (fillType)
            {
                case PolyFillType.pftEvenOdd: return C2.FillRule.EvenOdd;
                case PolyFillType.pftNonZero: return C2.FillRule.NonZero;
                case PolyFillType.pftPositive: return C2.FillRule.Positive;
                default: return C2.FillRule.Negative;
            }
        }
    }
}
