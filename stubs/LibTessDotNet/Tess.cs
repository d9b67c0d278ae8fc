// Stand-in for LibTessDotNet's Tess: even-odd triangulation of contours by hole bridging and ear clipping.
using System;
using System.Collections.Generic;
using System.Linq;

namespace LibTessDotNet
{
    public struct Vec3
    {
        public float X, Y, Z;
        public Vec3(float x, float y, float z) { X = x; Y = y; Z = z; }
    }

    /// <summary>
    /// This ContourVertex has no Data field, unlike LibTessDotNet's, so no per-vertex data travels
    /// with a vertex.
    /// </summary>
    public struct ContourVertex { public Vec3 Position; }

    /// <summary>
    /// Only EvenOdd exists here, while LibTessDotNet also offers NonZero, Positive, Negative and
    /// AbsGeqTwo.
    /// </summary>
    public enum WindingRule { EvenOdd }

    /// <summary>
    /// Only Polygons exists here, while LibTessDotNet also has ConnectedPolygons and
    /// BoundaryContours.
    /// </summary>
    public enum ElementType { Polygons }

    public delegate object CombineCallback(Vec3 position, object[] data, float[] weights);

    public class Tess
    {
        private readonly List<ContourVertex[]> contours = new List<ContourVertex[]>();
        private List<List<int>> rings;
        private double[] xs, ys;

        public bool NoEmptyPolygons;
        public ContourVertex[] Vertices { get; private set; } = new ContourVertex[0];
        public int[] Elements { get; private set; } = new int[0];
        public int ElementCount { get; private set; }

        public void AddContour(ContourVertex[] vertices) { contours.Add(vertices); }

        // Triangulates the contours added since the last call (only triangles, even-odd filling).
        public void Tessellate(WindingRule windingRule, ElementType elementType, int polySize, CombineCallback combineCallback)
        {
            // The windingRule, elementType and polySize arguments are ignored, and the output is
            // always even-odd triangles, whereas LibTessDotNet merges triangles into polygons of
            // up to polySize vertices.
            var verts = new List<ContourVertex>();
            rings = new List<List<int>>();
            foreach (var c in contours)
            {
                var ring = new List<int>();
                foreach (var v in c)
                {
                    if (ring.Count > 0 && SamePos(verts[ring[ring.Count - 1]], v)) continue;
                    ring.Add(verts.Count);
                    verts.Add(v);
                }
                while (ring.Count > 1 && SamePos(verts[ring[0]], verts[ring[ring.Count - 1]])) ring.RemoveAt(ring.Count - 1);
                if (ring.Count >= 3) rings.Add(ring);
            }
            contours.Clear();
            Vertices = verts.ToArray();
            // Only X and Y shape the result here, whereas LibTessDotNet projects the contours onto
            // their plane, so contours tilted in 3D are handled there but not here.
            xs = verts.Select(v => (double)v.Position.X).ToArray();
            ys = verts.Select(v => (double)v.Position.Y).ToArray();

            // Report every proper crossing of two input edges as a new vertex to the callback.
            var edges = rings.SelectMany(r => r.Select((v, i) => (a: v, b: r[(i + 1) % r.Count]))).ToList();
            for (int i = 0; i < edges.Count && combineCallback != null; i++)
                for (int j = i + 1; j < edges.Count; j++)
                {
                    var (a, b) = edges[i];
                    var (c, d) = edges[j];
                    double d1 = Cross(c, d, a), d2 = Cross(c, d, b), d3 = Cross(a, b, c), d4 = Cross(a, b, d);
                    if (d1 * d2 >= 0 || d3 * d4 >= 0) continue;
                    double t = d1 / (d1 - d2), s = d3 / (d3 - d4);
                    Vec3 p = Vertices[a].Position, q = Vertices[b].Position;
                    var at = new Vec3((float)(p.X + t * (q.X - p.X)), (float)(p.Y + t * (q.Y - p.Y)), (float)(p.Z + t * (q.Z - p.Z)));
                    // Crossings are only reported here: the callback gets four nulls as data, its
                    // result is dropped, and no vertex is added and no edge is split.
                    // LibTessDotNet instead passes the four endpoints' data and adds the returned
                    // value as a new output vertex.
                    combineCallback(at, new object[4], new[] { (float)(1 - t) / 2, (float)t / 2, (float)(1 - s) / 2, (float)s / 2 });
                }

            // Nesting depth of each contour, from a point just inside its lowest-leftmost corner.
            var samples = rings.Select(r =>
            {
                int m = Enumerable.Range(0, r.Count).OrderBy(i => xs[r[i]]).ThenBy(i => ys[r[i]]).First();
                int v = r[m], p = r[(m + r.Count - 1) % r.Count], q = r[(m + 1) % r.Count];
                return (x: xs[v] + 0.01 * (xs[p] + xs[q] - 2 * xs[v]), y: ys[v] + 0.01 * (ys[p] + ys[q] - 2 * ys[v]));
            }).ToArray();
            var depth = samples.Select((s, i) => rings.Where((r, j) => j != i && Inside(s.x, s.y, r)).Count()).ToArray();

            var tris = new List<int>();
            for (int o = 0; o < rings.Count; o++)
            {
                if (depth[o] % 2 != 0) continue;
                var poly = new List<int>(rings[o]);
                if (Area(poly) < 0) poly.Reverse();
                var holes = Enumerable.Range(0, rings.Count)
                    .Where(h => depth[h] == depth[o] + 1 && Inside(samples[h].x, samples[h].y, rings[o]))
                    .Select(h => { var r = new List<int>(rings[h]); if (Area(r) > 0) r.Reverse(); return r; })
                    .OrderByDescending(r => r.Max(v => xs[v])).ToList();
                for (int h = 0; h < holes.Count; h++)
                    poly = Bridge(poly, holes[h], holes.Skip(h + 1));
                Clip(poly, tris);
            }
            Elements = tris.ToArray();
            ElementCount = tris.Count / 3;
        }

        // Joins a hole into the polygon through its rightmost vertex and the nearest vertex it can see.
        private List<int> Bridge(List<int> poly, List<int> hole, IEnumerable<List<int>> others)
        {
            int m = Enumerable.Range(0, hole.Count).OrderByDescending(i => xs[hole[i]]).ThenByDescending(i => ys[hole[i]]).First();
            int mv = hole[m];
            var blockers = new List<List<int>> { poly, hole };
            blockers.AddRange(others);
            int best = 0;
            double bestScore = double.MaxValue;
            for (int k = 0; k < poly.Count; k++)
            {
                double dx = xs[poly[k]] - xs[mv], dy = ys[poly[k]] - ys[mv];
                double score = dx * dx + dy * dy + (Visible(mv, k, poly, blockers) ? 0 : 1e30);
                if (score < bestScore) { bestScore = score; best = k; }
            }
            var merged = poly.Take(best + 1).ToList();
            merged.AddRange(hole.Skip(m));
            merged.AddRange(hole.Take(m + 1));
            merged.AddRange(poly.Skip(best));
            return merged;
        }

        private bool Visible(int m, int k, List<int> poly, List<List<int>> blockers)
        {
            int v = poly[k], p = poly[(k + poly.Count - 1) % poly.Count], q = poly[(k + 1) % poly.Count];
            if (Same(m, v)) return true;
            bool inWedge = Cross(p, v, q) >= 0 ? Cross(p, v, m) > 0 && Cross(v, q, m) > 0 : Cross(p, v, m) > 0 || Cross(v, q, m) > 0;
            if (!inWedge) return false;
            foreach (var r in blockers)
                for (int i = 0; i < r.Count; i++)
                {
                    int a = r[i], b = r[(i + 1) % r.Count];
                    if (Cross(a, b, m) * Cross(a, b, v) < 0 && Cross(m, v, a) * Cross(m, v, b) < 0) return false;
                    bool onSegment = Cross(m, v, a) == 0 && (xs[a] - xs[m]) * (xs[a] - xs[v]) + (ys[a] - ys[m]) * (ys[a] - ys[v]) < 0;
                    if (onSegment && !Same(a, m) && !Same(a, v)) return false;
                }
            double mx = (xs[m] + xs[v]) / 2, my = (ys[m] + ys[v]) / 2;
            return rings.Count(r => Inside(mx, my, r)) % 2 == 1;
        }

        // Ear clipping of a counter-clockwise polygon; flat corners go first, then clean ears, then any convex corner.
        private void Clip(List<int> poly, List<int> tris)
        {
            while (poly.Count >= 3)
            {
                int n = poly.Count, pick = -1;
                for (int mode = 0; mode < 3 && pick < 0; mode++)
                    for (int i = 0; i < n && pick < 0; i++)
                    {
                        int a = poly[(i + n - 1) % n], b = poly[i], c = poly[(i + 1) % n];
                        double cr = Cross(a, b, c);
                        bool ok = mode == 0 ? Flat(a, b, c) : cr > 0 && !Flat(a, b, c) && (mode == 2 || Empty(a, b, c, poly));
                        if (ok) pick = i;
                    }
                if (pick < 0) pick = 0;
                int pa = poly[(pick + n - 1) % n], pb = poly[pick], pc = poly[(pick + 1) % n];
                if (!(NoEmptyPolygons && Flat(pa, pb, pc)))
                    tris.AddRange(Cross(pa, pb, pc) >= 0 ? new[] { pa, pb, pc } : new[] { pc, pb, pa });
                poly.RemoveAt(pick);
            }
        }

        private bool Empty(int a, int b, int c, List<int> poly)
        {
            foreach (int v in poly)
                if (!Same(v, a) && !Same(v, b) && !Same(v, c) && Cross(a, b, v) >= 0 && Cross(b, c, v) >= 0 && Cross(c, a, v) >= 0)
                    return false;
            return true;
        }

        private bool Flat(int a, int b, int c)
        {
            double cr = Cross(a, b, c);
            double ab = (xs[b] - xs[a]) * (xs[b] - xs[a]) + (ys[b] - ys[a]) * (ys[b] - ys[a]);
            double bc = (xs[c] - xs[b]) * (xs[c] - xs[b]) + (ys[c] - ys[b]) * (ys[c] - ys[b]);
            return cr * cr <= 1e-14 * ab * bc;
        }

        private bool Inside(double px, double py, List<int> r)
        {
            bool inside = false;
            for (int i = 0, j = r.Count - 1; i < r.Count; j = i++)
            {
                double xi = xs[r[i]], yi = ys[r[i]], xj = xs[r[j]], yj = ys[r[j]];
                if ((yi > py) != (yj > py) && px < xi + (py - yi) * (xj - xi) / (yj - yi)) inside = !inside;
            }
            return inside;
        }

        private double Area(List<int> r) =>
            r.Select((v, i) => xs[v] * ys[r[(i + 1) % r.Count]] - xs[r[(i + 1) % r.Count]] * ys[v]).Sum() / 2;

        private double Cross(int a, int b, int c) => (xs[b] - xs[a]) * (ys[c] - ys[a]) - (ys[b] - ys[a]) * (xs[c] - xs[a]);

        private bool Same(int a, int b) => xs[a] == xs[b] && ys[a] == ys[b];

        private static bool SamePos(ContourVertex a, ContourVertex b) => a.Position.X == b.Position.X && a.Position.Y == b.Position.Y;
    }
}
