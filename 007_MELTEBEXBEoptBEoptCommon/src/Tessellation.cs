/*
 * Triangulates a flat polygon, optionally with holes, using LibTessDotNet. Triangulate feeds the
 * outline and the hole contours to the Tess instance using only x and y. It tessellates with the
 * even-odd rule into three-vertex polygons and copies each triangle back into Vertex structs.
 * PolygonIntersection is cleared at the start of each call and set by VertexCombine when the
 * tessellator has to create a vertex where edges cross.
 */
using LibTessDotNet;

namespace MELTEBEX.BEopt.BEoptCommon
{
    public class Tessellation
    {
        public struct Vertex
            {public double x; public double y; public double z;}
        public struct PolygonType
            {public Vertex[] Vertices;}
        private readonly Tess tess;
        public int[] Triangles;
        public bool PolygonIntersection;
        public Tessellation()
        {
            this.tess = new Tess();
            // NoEmptyPolygons leaves degenerate triangles out of the result.
            this.tess.NoEmptyPolygons = true;

        }
        public PolygonType[] Triangulate(Vertex[] polypoint, PolygonType[] polypointHoles)
        {
            this.PolygonIntersection = false;
            PolygonType[] returnval;
            ContourVertex[] contour = new ContourVertex[polypoint.Length];
            for (int i = 0; i < polypoint.Length; i++)
            {
                // z is dropped and the coordinates are narrowed to float, so the polygon is
                // treated as lying in the xy plane.
                contour[i].Position = new Vec3((float)polypoint[i].x, (float)polypoint[i].y, 0);
            }
            this.tess.AddContour(contour);
            // The loop starts at index 1, so entry 0 of polypointHoles is never added as a
            // contour. An array with zero or one entries adds no holes.
            for (int i = 1; i < polypointHoles.Length; i++)
            {
                ContourVertex[] contourHoles = new ContourVertex[polypointHoles[i].Vertices.Length];
                for (int j = 0; j < polypointHoles[i].Vertices.Length; j++)
                    contourHoles[j].Position = new Vec3((float)polypointHoles[i].Vertices[j].x, (float)polypointHoles[i].Vertices[j].y, 0);
                this.tess.AddContour(contourHoles);
            }
            
            // Under the even-odd rule, a region inside two contours, such as a hole within the
            // outline, counts as outside and gets no triangles.
            this.tess.Tessellate(WindingRule.EvenOdd, ElementType.Polygons, 3, VertexCombine);
            
            int numTriangles = this.tess.ElementCount;
            returnval = new PolygonType[numTriangles];
            // Elements lists three vertex indices per triangle. For example, triangle t=2 uses
            // Elements[6], [7] and [8] as indices into Vertices.
            for (int t = 0; t < numTriangles; t++)
            {
                returnval[t].Vertices = new Vertex[3];
                returnval[t].Vertices[0].x = this.tess.Vertices[this.tess.Elements[t * 3]].Position.X;
                returnval[t].Vertices[0].y = this.tess.Vertices[this.tess.Elements[t * 3]].Position.Y;
                returnval[t].Vertices[0].z = this.tess.Vertices[this.tess.Elements[t * 3]].Position.Z;
                returnval[t].Vertices[1].x = this.tess.Vertices[this.tess.Elements[t * 3 + 1]].Position.X;
                returnval[t].Vertices[1].y = this.tess.Vertices[this.tess.Elements[t * 3 + 1]].Position.Y;
                returnval[t].Vertices[1].z = this.tess.Vertices[this.tess.Elements[t * 3 + 1]].Position.Z;
                returnval[t].Vertices[2].x = this.tess.Vertices[this.tess.Elements[t * 3 + 2]].Position.X;
                returnval[t].Vertices[2].y = this.tess.Vertices[this.tess.Elements[t * 3 + 2]].Position.Y;
                returnval[t].Vertices[2].z = this.tess.Vertices[this.tess.Elements[t * 3 + 2]].Position.Z;
            }
                      
            return returnval;
        }

        /// <summary>
        /// Returning null leaves the new vertex with no attached data; callers only see the flag.
        /// </summary>
        private object VertexCombine(Vec3 position, object[] data, float[] weights)
            {
            this.PolygonIntersection = true;
            return null;
            }
    }
}
