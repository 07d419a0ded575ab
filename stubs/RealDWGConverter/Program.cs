// A stand-in for RealDWGConverter.exe, the outside Windows converter program (built on a commercial CAD SDK) that
// 013's RealDWGExport and RealDWGImport start. It does the file work it can from the files it is given and writes no
// DWG binary format, only DXF text:
//   -export <bin> <dwg>              reads the intermediate .bin that RealDWGExport writes and writes its layers, arcs,
//                                    circles, lines/polylines and texts as DXF text to <dwg>, in the designer's feet
//                                    ($INSUNITS 2; splines, images and blocks are passed over);
//   -import <dwg> <geom> [-explode]  reads such a DXF (layers, ARC, CIRCLE, LINE, POLYLINE, TEXT, MTEXT) and writes
//                                    the GEOM file (version 4, in inches) that RealDWGImport reads.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;

static class Program
{
    static readonly Encoding Latin1 = Encoding.GetEncoding("iso-8859-1");
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    // RGB of the colour indexes 1 to 9; index 7 stands for both black and white.
    static readonly int[] AciRgb = { -1, 0xFF0000, 0xFFFF00, 0x00FF00, 0x00FFFF, 0x0000FF, 0xFF00FF, 0x000000, 0x808080, 0xC0C0C0 };
    // Inches in one unit of $INSUNITS 0 to 10 (none, read as inches; in, ft, mi, mm, cm, m, km, microinch, mil, yd).
    static readonly double[] Inches = { 1, 1, 12, 63360, 1 / 25.4, 1 / 2.54, 1 / 0.0254, 1 / 0.0000254, 1e-6, 1e-3, 36 };

    static int Main(string[] args)
    {
        if (args.Length >= 3 && args[0] == "-export") { Export(args[1], args[2]); return 0; }
        if (args.Length >= 3 && args[0] == "-import") { Import(args[1], args[2]); return 0; }
        Console.Error.WriteLine("usage: RealDWGConverter -export <bin> <dwg> | -import <dwg> <geom> [-explode]");
        return 1;
    }

    static int ToAci(int rgb)
    {
        if (rgb == 0xFFFFFF) return 7;
        int best = 7; long bestD = long.MaxValue;
        for (int i = 1; i < AciRgb.Length; i++)
        {
            long dr = (rgb >> 16 & 255) - (AciRgb[i] >> 16 & 255), dg = (rgb >> 8 & 255) - (AciRgb[i] >> 8 & 255), db = (rgb & 255) - (AciRgb[i] & 255);
            long d = dr * dr + dg * dg + db * db;
            if (d < bestD) { bestD = d; best = i; }
        }
        return best;
    }

    static string Rle(BinaryReader br) { return Latin1.GetString(br.ReadBytes(br.ReadInt32())); }
    static void Rle(BinaryWriter bw, string s) { byte[] b = Latin1.GetBytes(s); bw.Write(b.Length); bw.Write(b); }
    static double[] P(BinaryReader br) { return new[] { br.ReadDouble(), br.ReadDouble(), br.ReadDouble() }; }
    static string Flat(string s) { return s.Replace("\r\n", "\\P").Replace("\n", "\\P"); }
    static double Deg(double rad) { return rad * 180 / Math.PI; }

    class Ent { public int Aci; public int Rgb = -1; public string Layer; public bool Visible; }

    // Colour (flag 2: ARGB, flag 3: colour index) and the common properties of an entity record of the .bin.
    static Ent ReadEnt(BinaryReader br)
    {
        var e = new Ent();
        int flag = br.ReadInt32(), val = br.ReadInt32();
        if (flag == 3) e.Aci = val; else { e.Rgb = val & 0xFFFFFF; e.Aci = ToAci(e.Rgb); }
        Rle(br); e.Layer = Rle(br); br.ReadInt32(); Rle(br); br.ReadInt32();
        e.Visible = br.ReadInt32() != 0;
        if (e.Layer.Length == 0) e.Layer = "0";
        return e;
    }

    static void Export(string binFile, string dxfFile)
    {
        using (var br = new BinaryReader(File.OpenRead(binFile)))
        using (var w = new StreamWriter(dxfFile, false, Latin1))
        {
            Action<int, object> g = (c, v) => w.Write(c.ToString(Inv) + "\n" + (v is double ? ((double)v).ToString("R", Inv) : Convert.ToString(v, Inv)) + "\n");
            Action<double[], int> pt = (p, c) => { g(c, p[0]); g(c + 10, p[1]); g(c + 20, p[2]); };
            Action<string, Ent> head = (type, e) => { g(0, type); g(8, e.Layer); g(62, e.Aci); if (e.Rgb >= 0) g(420, e.Rgb); if (!e.Visible) g(60, 1); };

            Rle(br);                    // the target file name
            br.ReadBytes(4 * 4 + 4 * 8 + 4); // version, units, dwg/dxf, format, extents, entity count
            int n = br.ReadInt32();
            g(0, "SECTION"); g(2, "HEADER"); g(9, "$INSUNITS"); g(70, 2); g(0, "ENDSEC"); // 013 reads inches as twelfths: feet
            g(0, "SECTION"); g(2, "TABLES"); g(0, "TABLE"); g(2, "LAYER"); g(70, n + 1);
            var names = new HashSet<string> { "0" };
            g(0, "LAYER"); g(2, "0"); g(70, 0); g(62, 7); g(6, "CONTINUOUS");
            for (int i = 0; i < n; i++)
            {
                string name = Rle(br); br.ReadInt32();
                int flag = br.ReadInt32(), val = br.ReadInt32();
                bool notOn = br.ReadInt32() != 0, notFrozen = br.ReadInt32() != 0;
                if (!names.Add(name)) continue;
                // Not frozen but not on: locked.
                g(0, "LAYER"); g(2, name); g(70, (notFrozen ? 0 : 1) | (notOn && notFrozen ? 4 : 0));
                g(62, flag == 3 ? val : ToAci(val & 0xFFFFFF)); g(6, "CONTINUOUS");
            }
            g(0, "ENDTAB"); g(0, "ENDSEC"); g(0, "SECTION"); g(2, "ENTITIES");

            n = br.ReadInt32(); // arcs
            for (int i = 0; i < n; i++)
            {
                var e = ReadEnt(br); var c = P(br); double end = br.ReadDouble(); var nrm = P(br);
                double r = br.ReadDouble(), start = br.ReadDouble(), th = br.ReadDouble();
                head("ARC", e); pt(c, 10); g(40, r); g(50, Deg(start)); g(51, Deg(end)); g(39, th); pt(nrm, 210);
            }
            n = br.ReadInt32(); // splines: four points each, passed over
            for (int i = 0; i < n; i++) { ReadEnt(br); br.ReadBytes(4 * 24); }
            n = br.ReadInt32(); // circles
            for (int i = 0; i < n; i++)
            {
                var e = ReadEnt(br); var c = P(br); var nrm = P(br); double r = br.ReadDouble(); br.ReadDouble(); // line thickness
                head("CIRCLE", e); pt(c, 10); g(40, r); pt(nrm, 210);
            }
            br.ReadInt32(); // faces: always none
            n = br.ReadInt32(); // lines and polylines
            for (int i = 0; i < n; i++)
            {
                var e = ReadEnt(br); bool closed = br.ReadInt32() != 0; P(br); br.ReadInt32();
                br.ReadDouble(); int nv = br.ReadInt32(); // line thickness, vertex count
                head("POLYLINE", e); g(66, 1); pt(new double[3], 10); g(70, (closed ? 1 : 0) | 8);
                for (int v = 0; v < nv; v++) { g(0, "VERTEX"); g(8, e.Layer); pt(P(br), 10); g(70, 32); }
                g(0, "SEQEND"); g(8, e.Layer);
            }
            for (int m = 0; m < 2; m++) // single-line texts, then multiline texts
            {
                n = br.ReadInt32();
                for (int i = 0; i < n; i++)
                {
                    var e = ReadEnt(br); P(br); double h = br.ReadDouble(); br.ReadBytes(16);
                    int just = br.ReadInt32(); P(br); br.ReadDouble(); var pos = P(br); double rot = br.ReadDouble();
                    string s = Flat(Rle(br)); br.ReadInt32(); double wf = br.ReadDouble();
                    if (m == 0)
                    {
                        Rle(br); // font
                        head("TEXT", e); pt(pos, 10); g(40, h); g(1, s); g(50, Deg(rot)); g(41, wf);
                        g(72, just < 6 ? 0 : (just - 6) % 3); g(73, just < 6 ? 0 : 3 - (just - 6) / 3); pt(pos, 11);
                    }
                    else
                    {
                        double width = br.ReadDouble();
                        head("MTEXT", e); pt(pos, 10); g(40, h); g(41, width); g(71, just); g(1, s); g(50, Deg(rot));
                    }
                }
            }
            // Images and blocks follow in the .bin; this stand-in does not write them.
            g(0, "ENDSEC"); g(0, "EOF");
        }
    }

    class Rec
    {
        public List<KeyValuePair<int, string>> G = new List<KeyValuePair<int, string>>();
        public List<Rec> Vertices = new List<Rec>();
        public string Type { get { return G[0].Value; } }
        public string S(int code, string def = null) { foreach (var kv in G) if (kv.Key == code) return kv.Value; return def; }
        public double D(int code, double def = 0) { string s = S(code); return s == null ? def : double.Parse(s, Inv); }
        public int I(int code, int def = 0) { return (int)D(code, def); }
    }

    static void Import(string dxfFile, string geomFile)
    {
        string[] lines = File.ReadAllLines(dxfFile, Latin1);
        var layers = new List<Rec>();
        var ents = new List<Rec>();
        string section = null;
        Rec cur = null, poly = null;
        double k = 1; // inches per drawing unit
        for (int i = 0; i + 1 < lines.Length; i += 2)
        {
            int code = int.Parse(lines[i].Trim(), Inv);
            string v = code == 1 ? lines[i + 1] : lines[i + 1].Trim();
            if (code == 9 && v == "$INSUNITS") { int u = int.Parse(lines[i + 3].Trim(), Inv); k = u >= 0 && u < Inches.Length ? Inches[u] : 1; }
            if (code == 0)
            {
                cur = new Rec();
                if (v == "VERTEX" && poly != null) poly.Vertices.Add(cur);
                else if (v == "SEQEND") poly = null;
                else if (v == "LAYER" && section == "TABLES") layers.Add(cur);
                else if (section == "ENTITIES") { ents.Add(cur); if (v == "POLYLINE") poly = cur; }
            }
            if (cur == null) continue;
            cur.G.Add(new KeyValuePair<int, string>(code, v));
            if (code == 2 && cur.Type == "SECTION") section = v;
        }

        // Layers that entities name but the table lacks (such as "0") are added.
        var layerIndex = new Dictionary<string, int>();
        foreach (var l in layers) layerIndex[l.S(2)] = layerIndex.Count;
        foreach (var e in ents)
            if (!layerIndex.ContainsKey(e.S(8, "0")))
            {
                var l = new Rec(); l.G.Add(new KeyValuePair<int, string>(0, "LAYER")); l.G.Add(new KeyValuePair<int, string>(2, e.S(8, "0")));
                layers.Add(l); layerIndex[e.S(8, "0")] = layerIndex.Count;
            }

        using (var bw = new BinaryWriter(File.Create(geomFile)))
        {
            Action<int> color = aci => { bw.Write(aci == 0 ? 1 : 0); bw.Write(aci > 0 && aci < 256 ? 1 : 0); bw.Write(aci == 256 ? 1 : 0); bw.Write(aci); };
            Action<Rec, int> pt = (r, c) => { bw.Write(r.D(c) * k); bw.Write(r.D(c + 10) * k); bw.Write(r.D(c + 20) * k); };
            Action<Rec> normal = r => { bw.Write(r.D(210)); bw.Write(r.D(220)); bw.Write(r.D(230, 1)); };
            Action<Rec> props = r =>
            {
                color(r.I(62, 256)); Rle(bw, ""); Rle(bw, r.S(8, "0")); bw.Write(layerIndex[r.S(8, "0")]);
                Rle(bw, "CONTINUOUS"); bw.Write(0); bw.Write(r.I(60) == 1 ? 0 : 1);
            };
            Func<string, IList<Rec>> of = t => ents.Where(e => e.Type == t).ToList();
            Func<Rec, string> text = r => (r.S(1) ?? "").Replace("\\P", "\n");

            Rle(bw, dxfFile); bw.Write(4); bw.Write(0); bw.Write(0); // file, version, unit type, polyline width flag
            bw.Write(layers.Count);
            foreach (var l in layers)
            {
                int aci = l.I(62, 7), flags = l.I(70);
                Rle(bw, l.S(2)); bw.Write(layerIndex[l.S(2)]);
                color(Math.Abs(aci) > 0 && Math.Abs(aci) < 256 ? Math.Abs(aci) : 7);
                bw.Write((flags & 4) == 0 ? 1 : 0); bw.Write((flags & 1) == 0 && aci >= 0 ? 1 : 0);
            }
            var arcs = of("ARC");
            bw.Write(arcs.Count);
            foreach (var r in arcs)
            {
                props(r); pt(r, 10); bw.Write(r.D(51) * Math.PI / 180); normal(r); bw.Write(r.D(40) * k);
                bw.Write(r.D(50) * Math.PI / 180); bw.Write(r.D(39) * k);
            }
            var circles = of("CIRCLE");
            bw.Write(circles.Count);
            foreach (var r in circles) { props(r); pt(r, 10); normal(r); bw.Write(r.D(40) * k); bw.Write(r.D(39) * k); }
            bw.Write(0); // faces
            var polys = ents.Where(e => e.Type == "POLYLINE" || e.Type == "LINE").ToList();
            bw.Write(polys.Count);
            foreach (var r in polys)
            {
                props(r); bw.Write(r.I(70) & 1); normal(r); bw.Write(0); bw.Write(r.D(39) * k);
                if (r.Type == "LINE") { bw.Write(2); pt(r, 10); pt(r, 11); continue; }
                bw.Write(r.Vertices.Count);
                foreach (var v in r.Vertices) pt(v, 10);
            }
            var texts = of("TEXT");
            bw.Write(texts.Count);
            foreach (var r in texts)
            {
                int h = r.I(72), v = r.I(73);
                props(r); pt(r, r.S(11) != null ? 11 : 10); bw.Write(r.D(40) * k); bw.Write(h); bw.Write(h == 0 && v == 0 ? 1 : 0);
                bw.Write(0); bw.Write(0); bw.Write(h == 0 && v == 0 ? 0 : 6 + (3 - v) * 3 + h); normal(r); bw.Write(r.D(51));
                pt(r, 10); bw.Write(r.D(50) * Math.PI / 180); Rle(bw, text(r)); bw.Write(v); bw.Write(r.D(41, 1));
            }
            var mtexts = of("MTEXT");
            bw.Write(mtexts.Count);
            foreach (var r in mtexts)
            {
                props(r); pt(r, 10); bw.Write(r.D(40) * k); bw.Write(0); bw.Write(0); bw.Write(0); bw.Write(0); bw.Write(r.I(71, 1));
                normal(r); bw.Write(0.0); pt(r, 10); bw.Write(r.D(50) * Math.PI / 180); Rle(bw, text(r)); bw.Write(0); bw.Write(1.0);
                bw.Write(r.D(41) * k);
            }
        }
    }
}
