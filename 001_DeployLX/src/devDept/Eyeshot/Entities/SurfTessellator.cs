/*
 * Builds triangle meshes for trimmed surfaces. Tessellate filters and rescales the parameter-space
 * trim loops, seeds interior points, inserts extra points along trim edges whose 3D edge is
 * curved, and passes the result to Triangle.NET. Seeding uses a regular grid for spherical
 * surfaces and recursive patch subdivision for plain and some revolved surfaces. The resulting 2D
 * vertices are mapped back to (u, v) and evaluated on the surface with normals; collapsed
 * triangles at a top or bottom edge are dropped, edges whose end normals differ too much are
 * split, and the arrays are compacted into the surface. Recursive subdivision runs through
 * TessellatePatch, which classifies each patch against the loops, tests flatness with IsPatchFlat
 * and splits with SplitAndAdjust, collecting corner vertices and quad faces in the instance
 * fields. TriangulatePlanarSurface triangulates the loops directly and gives every vertex the
 * plane normal.
 */
using System;
using devDept.Geometry;
using TriangleNet.Geometry;
using TriangleNet.Meshing;
using System.Collections.Generic;
using System.Linq;
using TriangleNet.Topology;
using Details2;
using LicenseEvents;

#pragma warning disable 1591

namespace devDept.Eyeshot.Entities
{
	/// <summary>
	/// Instance methods pass data through the four fields below, which ProcessSurfBase resets at
	/// its start; static methods work only on their arguments and the objects those reach.
	/// </summary>
	class SurfTessellator
	{
		/// <summary>
		/// Corner vertices made by NewVertex during subdivision, each a PointNormalUv carrying its
		/// (u, v); a patch names its four corners by index through int_5, int_7, int_6 and int_8,
		/// and the two halves of a split share the indices on the split line.
		/// </summary>
		List<Point3D> vertices;
		/// <summary>
		/// Quads of corner indices in the order int_5, int_7, int_8, int_6, added only for patches
		/// that are flat and wholly inside the trim loops.
		/// </summary>
		List<int[]> faces;
		/// <summary>
		/// Triangles of the latest triangulation, as indices into the Triangle.NET vertex order.
		/// </summary>
		List<IndexTriangle> tessTriangles;
		/// <summary>
		/// Trim loops read by ClassifyPatch; loop 0 needs an up-to-date bounding rectangle because
		/// ClassifyPatch tests against its Min and Max first.
		/// </summary>
		Polygon2D[] polygons;

		/// <summary>
		/// Splits a patch in two, then gives both halves shared corner vertices on the split line;
		/// the second step reads the halves' Pw entries and domains, so the order cannot be
		/// swapped.
		/// </summary>
		internal void SplitAndAdjust(NurbsPatch surfSubPatch, out NurbsPatch surfSubPatchU, out NurbsPatch surfSubPatchV, bool U, IList<Point3D> vertices)
		{
			SplitPatch(surfSubPatch, out surfSubPatchU, out surfSubPatchV, U);

			ProcessQuadEdgesOnBoundingBox(surfSubPatch, surfSubPatchU, surfSubPatchV, U, vertices);
		}
		
		/// <summary>
		/// Splits at a knot chosen by KnotVectorExtender.Split, from double_1 with DegreeU when U
		/// is true and from V with DegreeV otherwise; both halves start as copies of the parent's
		/// corner indices and flags, and ProcessSplit then fills their Pw entries and knots.
		/// </summary>
		public static void SplitPatch(NurbsPatch surfSubPatch, out NurbsPatch surfSubPatchU, out NurbsPatch surfSubPatchV, bool U)
		{
			int k;
			double valueAtSplit;
			// ProcessSplit inserts valueAtSplit splits times and uses k as the Pw index where the
			// two halves meet.
			int splits = U
				? KnotVectorExtender.Split(surfSubPatch.double_1, surfSubPatch.method_120(), surfSubPatch.DegreeU, out k, out valueAtSplit)
				: KnotVectorExtender.Split(surfSubPatch.V, surfSubPatch.method_121(), surfSubPatch.DegreeV, out k, out valueAtSplit);

			// Corner indices and edge flags are copied unchanged here;
			// ProcessQuadEdgesOnBoundingBox later replaces the corners and flags on the new shared
			// edge.
			surfSubPatchU = new NurbsPatch();
			surfSubPatchU.int_5 = surfSubPatch.int_5;
			surfSubPatchU.int_7 = surfSubPatch.int_7;
			surfSubPatchU.int_6 = surfSubPatch.int_6;
			surfSubPatchU.int_8 = surfSubPatch.int_8;

			surfSubPatchU.bool_11 = surfSubPatch.bool_11;
			surfSubPatchU.bool_12 = surfSubPatch.bool_12;
			surfSubPatchU.bool_9 = surfSubPatch.bool_9;
			surfSubPatchU.bool_10 = surfSubPatch.bool_10;

			surfSubPatchU.bool_15 = surfSubPatch.bool_15;
			surfSubPatchU.bool_14 = surfSubPatch.bool_14;

			surfSubPatchU.enum43_0 = surfSubPatch.enum43_0;
			surfSubPatchU.bool_8 = surfSubPatch.bool_8;

			// bool_6 is cleared on a U split and bool_7 on a V split, in both halves; the other
			// one is inherited from the parent.
			if (U)
			{
				surfSubPatchU.bool_6 = false;
				surfSubPatchU.bool_7 = surfSubPatch.bool_7;
			} 
			else 
			{
				surfSubPatchU.bool_6 = surfSubPatch.bool_6;
				surfSubPatchU.bool_7 = false;
			}
			
			surfSubPatchV = new NurbsPatch();
			surfSubPatchV.int_5 = surfSubPatch.int_5;
			surfSubPatchV.int_7 = surfSubPatch.int_7;
			surfSubPatchV.int_6 = surfSubPatch.int_6;
			surfSubPatchV.int_8 = surfSubPatch.int_8;

			surfSubPatchV.bool_11 = surfSubPatch.bool_11;
			surfSubPatchV.bool_12 = surfSubPatch.bool_12;
			surfSubPatchV.bool_9 = surfSubPatch.bool_9;
			surfSubPatchV.bool_10 = surfSubPatch.bool_10;

			surfSubPatchV.bool_15 = surfSubPatch.bool_15;
			surfSubPatchV.bool_14 = surfSubPatch.bool_14;

			surfSubPatchV.enum43_0 = surfSubPatch.enum43_0;
			surfSubPatchV.bool_8 = surfSubPatch.bool_8;

			if (U)
			{
				surfSubPatchV.bool_6 = false;
				surfSubPatchV.bool_7 = surfSubPatch.bool_7;
			}
			else
			{
				surfSubPatchV.bool_6 = surfSubPatch.bool_6;
				surfSubPatchV.bool_7 = false;
			}

			ProcessSplit(surfSubPatch, valueAtSplit, surfSubPatchU, surfSubPatchV, U, splits, k);
		}

		/// <summary>
		/// Splits a whole Surface at a given value and index, copying only enum43_0, bool_8 and the
		/// bool_6/bool_7 pair; each half's Trimming is rebuilt with method_102 after ProcessSplit
		/// has filled it.
		/// </summary>
		public static void SplitSurface(Surface surface, double valueAtSplit, int k, out Surface surfaceU, out Surface surfaceV, bool U)
		{
			int a;
			// a receives the index where the halves meet and is passed on to ProcessSplit as k.
			int splits = U
				? KnotVectorExtender.Split(surface.double_1, valueAtSplit, k, surface.method_120(), surface.DegreeU, out a)
				: KnotVectorExtender.Split(surface.V, valueAtSplit, k, surface.method_121(), surface.DegreeV, out a);

			surfaceU = new Surface();
			surfaceU.enum43_0 = surface.enum43_0;
			surfaceU.bool_8 = surface.bool_8;

			if (U) 
			{
				surfaceU.bool_6 = false;
				surfaceU.bool_7 = surface.bool_7;
			} else
			{
				surfaceU.bool_6 = surface.bool_6;
				surfaceU.bool_7 = false;
			}
			
			surfaceV = new Surface();
			surfaceV.enum43_0 = surface.enum43_0;
			surfaceV.bool_8 = surface.bool_8;

			if (U)
			{
				surfaceV.bool_6 = false;
				surfaceV.bool_7 = surface.bool_7;
			}
			else {
				surfaceV.bool_6 = surface.bool_6;
				surfaceV.bool_7 = false;
			}

			ProcessSplit(surface, valueAtSplit, surfaceU, surfaceV, U, splits, a);

			Surface resizedSurfaceU = surfaceU;
			resizedSurfaceU.Trimming = resizedSurfaceU.method_102(Surface.Enum46.const_0);
			Surface resizedSurfaceV = surfaceV;
			resizedSurfaceV.Trimming = resizedSurfaceV.method_102(Surface.Enum46.const_0);
		}

		/// <summary>
		/// Works on a clone, so the input keeps its knots; the knot is inserted splits times before
		/// copying, and Pw index k along the split direction lands in both halves, as the last of
		/// the first and the first of the second.
		/// </summary>
		static void ProcessSplit(Surface surfSubPatch, double valueAtSplit, Surface surfSubPatchU, Surface surfSubPatchV, bool U, int splits, int k)
		{
			Surface clone = (Surface)surfSubPatch.Clone();

			if (splits > 0)
			{
				if (U)
				{
					clone.InsertKnotU(valueAtSplit, splits);
				}
				else
				{
					clone.InsertKnotV(valueAtSplit, splits);
				}
			}

			#region SurfaceU

			// Example with U true, k = 4 and clone.method_122() = 8: the first half is sized 5 and
			// takes Pw columns 0..4, the second is sized 8 - 4 = 4 and takes columns 4..7.
			surfSubPatchU.Resize(
				U ? k + 1 : clone.method_122(),
				U ? clone.method_123() : k + 1,
				clone.int_3,
				clone.q);

			for (int j = 0; j < surfSubPatchU.method_123(); j++)
			{
				for (int i = 0; i < surfSubPatchU.method_122(); i++)
				{
					surfSubPatchU.Pw[i, j] = (Point4D)clone.Pw[i, j].Clone();
				}
			}

			// Copies the first method_122() + int_3 values and repeats the last one once more;
			// with a size of 5 and int_3 = 3, indices 0..7 are copied and index 8 is set equal to
			// index 7.
			for (int i = 0; i < surfSubPatchU.method_122() + surfSubPatchU.int_3; i++)
			{
				surfSubPatchU.double_1[i] = clone.double_1[i];
			}
			surfSubPatchU.double_1[surfSubPatchU.method_122() + surfSubPatchU.int_3] = clone.double_1[surfSubPatchU.method_122() + surfSubPatchU.int_3 - 1];

			// The V array follows the same pattern, sized by method_123() + q.
			for (int i = 0; i < surfSubPatchU.method_123() + surfSubPatchU.q; i++)
			{
				surfSubPatchU.V[i] = clone.V[i];
			}
			surfSubPatchU.V[surfSubPatchU.method_123() + surfSubPatchU.q] = clone.V[surfSubPatchU.method_123() + surfSubPatchU.q - 1];


			#endregion


			#region SurfaceV

			surfSubPatchV.Resize(
				U ? clone.method_122() - k : clone.method_122(),
				U ? clone.method_123() : clone.method_123() - k,
				clone.int_3,
				clone.q);

			for (int j = 0; j < surfSubPatchV.method_123(); j++)
			{
				for (int i = 0; i < surfSubPatchV.method_122(); i++)
				{
					surfSubPatchV.Pw[i, j] = (Point4D)clone.Pw[U ? i + k : i, U ? j : j + k].Clone();
				}
			}
			
			// Values are copied shifted by k from index 1 on, and index 0 is then set to
			// clone.double_1[k + 1], equal to index 1, so the start value appears twice, mirroring
			// the repeated end of the first half; on a V split this array is copied unshifted.
			for (int i = 1; i < surfSubPatchV.method_122() + surfSubPatchV.int_3 + 1; i++)
			{
				surfSubPatchV.double_1[i] = clone.double_1[U ? i + k : i];
			}
			surfSubPatchV.double_1[0] = clone.double_1[U ? k + 1 : 0];
			
			// Same rule for V with the roles swapped: shifted by k only on a V split.
			for (int i = 1; i < surfSubPatchV.method_123() + surfSubPatchV.q + 1; i++)
			{
				surfSubPatchV.V[i] = clone.V[U ? i : i + k];
			}
			surfSubPatchV.V[0] = clone.V[U ? 0 : k + 1];


			#endregion
		}

		/// <summary>
		/// Creates the two new corner vertices on the split line and hands them to the second half
		/// so both halves index the same vertices there. On a U split the first half's int_7 and
		/// int_8 become new vertices at DomainU.High and serve as the second half's int_5 and
		/// int_6; a V split does this with int_6 and int_8 at DomainV.High, which become the second
		/// half's int_5 and int_7.
		/// </summary>
		void ProcessQuadEdgesOnBoundingBox(NurbsPatch surfaceUV, NurbsPatch surfaceU, NurbsPatch surfaceV, bool U, IList<Point3D> vertices)
		{
			if (U)
			{
				surfaceU.int_8 = NewVertex(surfaceU, surfaceU.method_120(), surfaceU.method_121(), surfaceU.DomainU.High, surfaceU.DomainV.High, vertices);
				// The new edge has not been tested for straightness, so its flag is cleared
				// (bool_12 here, bool_11 on the second half) and IsPatchFlat tests it again.
				surfaceU.bool_12 = false;

				surfaceU.int_7 = NewVertex(surfaceU, surfaceU.method_120(), 0, surfaceU.DomainU.High, surfaceU.DomainV.Low, vertices);

				surfaceV.int_5 = surfaceU.int_7;
				surfaceV.int_6 = surfaceU.int_8;

				// When the parent's bool_9 edge was found straight, the new vertex on it is moved
				// onto the line through that edge's two parent corners, keeping both halves on the
				// parent's straight edge.
				if (surfaceUV.bool_9)
				{
					TriangleNormal(vertices[surfaceUV.int_5], vertices[surfaceUV.int_7], vertices[surfaceU.int_7]);
				}

				if (surfaceUV.bool_10)
				{
					TriangleNormal(vertices[surfaceUV.int_6], vertices[surfaceUV.int_8], vertices[surfaceU.int_8]);
				}


				surfaceV.bool_11 = false;
			}
			else
			{


				surfaceU.int_8 = NewVertex(surfaceU, surfaceU.method_120(), surfaceU.method_121(), surfaceU.DomainU.High, surfaceU.DomainV.High, vertices);
				surfaceU.bool_10 = false;

				surfaceU.int_6 = NewVertex(surfaceU, 0, surfaceU.method_121(), surfaceU.DomainU.Low, surfaceU.DomainV.High, vertices);

				surfaceV.int_5 = surfaceU.int_6;
				surfaceV.int_7 = surfaceU.int_8;

				// Same projection on a V split, using the parent's bool_11 and bool_12 edges.
				if (surfaceUV.bool_11)
				{
					TriangleNormal(vertices[surfaceUV.int_5], vertices[surfaceUV.int_6], vertices[surfaceU.int_6]);
				}

				if (surfaceUV.bool_12)
				{
					TriangleNormal(vertices[surfaceUV.int_7], vertices[surfaceUV.int_8], vertices[surfaceU.int_8]);
				}

				surfaceV.bool_9 = false;

			}
		}

		/// <summary>
		/// Moves S onto the line through A and B: t = AS·AB / |AB|² and S becomes A + t·AB.
		/// Example: A = (0,0,0), B = (2,0,0), S = (1,1,0) give t = 2 / 4 = 0.5 and S = (1,0,0).
		/// When A and B nearly coincide, t is 0 and S is moved onto A. The result is written into
		/// S's own coordinates.
		/// </summary>
		static void TriangleNormal(Point3D A, Point3D B, Point3D S)
		{
			Vector3D AB = new Vector3D(B.X - A.X, B.Y - A.Y, B.Z - A.Z);

			// AS*AB/|AB|^2
			Vector3D AS = new Vector3D(S.X - A.X, S.Y - A.Y, S.Z - A.Z);
			double ABLenSqr = AB.LengthSquared;

			double t = (ABLenSqr < 2.220446049250313e-16) ? 0.0 : AS * AB / ABLenSqr;

			S.X = A.X + t * AB.X;
			S.Y = A.Y + t * AB.Y;
			S.Z = A.Z + t * AB.Z;
		}
		
		/// <summary>
		/// Tests whether the row of Pw entries at index p3 (Pw[i, p3] when U is true, Pw[p3, i]
		/// otherwise) is straight within distance p7. The direction runs from the first point to
		/// the last point found, searching from the end, that lies at least 1e-9 away; each
		/// interior point's distance from that line is |offset × unit direction|, compared squared
		/// with p7². Example: (0,0,0), (1,0.05,0), (2,0,0) with p7 = 0.1 give distance 0.05, so
		/// true. Two points, or all points at the first, also give true.
		/// </summary>
		static bool CheckKnotV(Surface surface, double p7, int p3, bool U)
		{
			double[] p2 = null;
			if ((U ? surface.method_122() : surface.method_123()) == 2)
			{
				return true;
			}
			int num = (U ? surface.method_122() : surface.method_123()) - 1;
			double[] array = EvaluatePoint(0, U, p3, surface);
			double num2 = 0.0;
			for (int i = num; i > 0; i--)
			{
				if (num2 >= 1E-09)
				{
					break;
				}
				double[] array2 = EvaluatePoint(i, U, p3, surface);
				p2 = new double[]{ array2[0] - array[0], array2[1] - array[1], array2[2] - array[2] };
				num2 = Math.Sqrt(p2[0] * p2[0] + p2[1] * p2[1] + p2[2] * p2[2]);
			}
			if (p2 != null)
			{
				if (num2 > 1E-09)
				{
					p2[0] /= num2;
					p2[1] /= num2;
					p2[2] /= num2;
					double num3 = p7 * p7;
					for (int j = 1; j < num; j++)
					{
						double[] array3 = EvaluatePoint(j, U, p3, surface);
						double[] array4 = new double[]{ array3[0] - array[0], array3[1] - array[1], array3[2] - array[2] };
						double[] array5 = new double[]{ array4[1] * p2[2] - array4[2] * p2[1], array4[2] * p2[0] - array4[0] * p2[2], array4[0] * p2[1] - array4[1] * p2[0] };
						if (array5[0] * array5[0] + array5[1] * array5[1] + array5[2] * array5[2] > num3)
						{
							return false;
						}
					}
				}
			}

			return true;
		}

		/// <summary>
		/// Converts a Pw entry to 3D by dividing X, Y and Z by W; index1IsU chooses whether index1
		/// is the first or second Pw index.
		/// </summary>
		static double[] EvaluatePoint(int index1, bool index1IsU, int index2, Surface surface)
		{
			Point4D p9 = index1IsU ? surface.Pw[index1, index2] : surface.Pw[index2, index1];
			return new double[]
			{
				p9.X / p9.W,
				p9.Y / p9.W,
				p9.Z / p9.W
			};
		}

		/// <summary>
		/// Same conversion with the two Pw indices given directly.
		/// </summary>
		static double[] EvaluatePoint(int index1, int index2, Surface surface)
		{
			Point4D point1 = surface.Pw[index1, index2];
			return new double[]
			{
				point1.X / point1.W,
				point1.Y / point1.W,
				point1.Z / point1.W
			};
		}

		/// <summary>
		/// Decides whether a patch may stop splitting. Edge flags bool_9 to bool_12 are computed
		/// only while false, so a true flag inherited from a parent is never retested. bool_15
		/// turns true once both bool_9 and bool_10 hold and every row between them passes
		/// CheckKnotV with U true, bool_14 likewise for the other direction; only with both set do
		/// the corner-plane test and, for a positive angleTolerance, the normal-angle test run.
		/// </summary>
		internal static bool IsPatchFlat(NurbsPatch surfaceUV, double p7, double angleTolerance, IList<Point3D> vertices, ref double angleGlobal)
		{
			if (!surfaceUV.bool_11)
			{
				surfaceUV.bool_11 = CheckKnotV(surfaceUV, p7, 0, false);
			}
			if (!surfaceUV.bool_12)
			{
				surfaceUV.bool_12 = CheckKnotV(surfaceUV, p7, surfaceUV.method_120(), false);
			}
			if (!surfaceUV.bool_9)
			{
				surfaceUV.bool_9 = CheckKnotV(surfaceUV, p7, 0, true);
			}
			if (!surfaceUV.bool_10)
			{
				surfaceUV.bool_10 = CheckKnotV(surfaceUV, p7, surfaceUV.method_121(), true);
			}
			bool flag = true;
			// The loop stops at the first failing row, leaving flag false so bool_15 stays unset;
			// if bool_15 was already true the loop is skipped and flag stays true.
			if (!surfaceUV.bool_15 && surfaceUV.bool_9 && surfaceUV.bool_10)
			{
				int num = 1;
				int method_ = surfaceUV.method_121();
				while (num < method_ && (flag = CheckKnotV(surfaceUV, p7, num, true)))
				{
					num++;
				}
			}
			if (flag && surfaceUV.bool_9 && surfaceUV.bool_10)
			{
				surfaceUV.bool_15 = true;
			}
			flag = true;
			if (!surfaceUV.bool_14 && surfaceUV.bool_11 && surfaceUV.bool_12)
			{
				int num2 = 1;
				int method_2 = surfaceUV.method_120();
				while (num2 < method_2 && (flag = CheckKnotV(surfaceUV, p7, num2, false)))
				{
					num2++;
				}
			}
			if (flag && surfaceUV.bool_11 && surfaceUV.bool_12)
			{
				surfaceUV.bool_14 = true;
			}
			// Each corner's distance from the plane through the other three is computed; after
			// sorting, array[3] is the largest, and any corner farther than p7 fails the patch.
			if (surfaceUV.bool_14 && surfaceUV.bool_15)
			{
				double[] ppPoint1 = EvaluatePoint(0, 0, surfaceUV);
				double[] ppPoint2 = EvaluatePoint(0, surfaceUV.method_121(), surfaceUV);
				double[] ppPoint3 = EvaluatePoint(surfaceUV.method_120(), 0, surfaceUV);
				double[] ppPoint4 = EvaluatePoint(surfaceUV.method_120(), surfaceUV.method_121(), surfaceUV);
				double[] array = new double[]
				{
					TriangleNormal(ppPoint1, ppPoint2, ppPoint3, ppPoint4),
					TriangleNormal(ppPoint2, ppPoint3, ppPoint4, ppPoint1),
					TriangleNormal(ppPoint3, ppPoint4, ppPoint1, ppPoint2),
					TriangleNormal(ppPoint4, ppPoint1, ppPoint2, ppPoint3)
				};
				Array.Sort<double>(array);
				if (array[3] > p7)
				{
					return false;
				}
				// Normals at the int_5 and int_8 corners are cached on the shared vertices; a zero
				// normal is taken as not yet computed, so each is evaluated once.
				if (angleTolerance > 0.0)
				{
					if (((PointNormalUv)vertices[surfaceUV.int_5]).Normal.IsZero)
					{
						Vector3D vector3D = surfaceUV.Normal(surfaceUV.DomainU.Low, surfaceUV.DomainV.Low);
						((PointNormalUv)vertices[surfaceUV.int_5]).Nx = vector3D.X;
						((PointNormalUv)vertices[surfaceUV.int_5]).Ny = vector3D.Y;
						((PointNormalUv)vertices[surfaceUV.int_5]).Nz = vector3D.Z;
					}
					if (((PointNormalUv)vertices[surfaceUV.int_8]).Normal.IsZero)
					{
						Vector3D vector3D2 = surfaceUV.Normal(surfaceUV.DomainU.High, surfaceUV.DomainV.High);
						((PointNormalUv)vertices[surfaceUV.int_8]).Nx = vector3D2.X;
						((PointNormalUv)vertices[surfaceUV.int_8]).Ny = vector3D2.Y;
						((PointNormalUv)vertices[surfaceUV.int_8]).Nz = vector3D2.Z;
					}
					Vector3D vector3D3 = ((PointNormalUv)vertices[surfaceUV.int_5]).Normal;
					Vector3D vector3D4 = ((PointNormalUv)vertices[surfaceUV.int_8]).Normal;
					// angleGlobal is shared by reference over the whole recursion: a patch fails
					// when its corner-normal angle is above angleTolerance yet below the last
					// recorded angle, otherwise its angle becomes the new reference. Example: with
					// angleGlobal = 0.5 and angleTolerance = 0.1, an angle of 0.3 fails, 0.6
					// passes and records 0.6, and 0.05 passes and records 0.05.
					double num3 = Vector3D.AngleBetween(vector3D3, vector3D4);
					if (num3 < angleGlobal && num3 > angleTolerance)
					{
						return false;
					}
					angleGlobal = num3;
				}
				return true;
			}
			// Reached when the rows are not found straight in both directions.
			return false;
		}

		/// <summary>
		/// Returns the distance of p2 from the plane through p spanned by p1 − p and p0 − p. A
		/// spanning vector shorter than 1e-9 times |p2 − p| is replaced by p2 − p1 or p2 − p0, so a
		/// repeated corner still yields a plane. Example: p = (0,0,0), p0 = (1,0,0), p1 = (0,1,0),
		/// p2 = (1,1,0.2) give normal (0,0,−1) and distance 0.2.
		/// </summary>
		static double TriangleNormal(double[] p, double[] p0, double[] p1, double[] p2)
		{
			Vector3D vector3D = new Vector3D(p2[0] - p[0], p2[1] - p[1], p2[2] - p[2]);
			double length = vector3D.Length;
			Vector3D vector3D2 = new Vector3D(p0[0] - p[0], p0[1] - p[1], p0[2] - p[2]);
			double num = length * 1E-09;
			double num2 = num * num;
			if (vector3D2.LengthSquared < num2)
			{
				vector3D2 = new Vector3D(p2[0] - p1[0], p2[1] - p1[1], p2[2] - p1[2]);
			}
			Vector3D a = new Vector3D(p1[0] - p[0], p1[1] - p[1], p1[2] - p[2]);
			if (a.LengthSquared < num2)
			{
				a = new Vector3D(p2[0] - p0[0], p2[1] - p0[1], p2[2] - p0[2]);
			}
			Vector3D vector3D3 = Vector3D.Cross(a, vector3D2);
			vector3D3.Normalize();
			double num3 = vector3D3[0] * p[0] + vector3D3[1] * p[1] + vector3D3[2] * p[2];
			return Math.Abs(vector3D3[0] * p2[0] + vector3D3[1] * p2[1] + vector3D3[2] * p2[2] - num3);
		}

		/// <summary>
		/// Classifies the patch's (u, v) quad against the trim loops, drops it when outside, stores
		/// it as a face when flat and inside, and otherwise splits it and recurses on both halves
		/// with the same angleGlobal.
		/// </summary>
		void TessellatePatch(NurbsPatch patch, double tolerance, double angleTolerance, bool U, int depth, polygonStatusType status, ref double angleGlobal)
		{
			// Corners int_5, int_7, int_8, int_6 followed by int_5 again form a closed loop, whose
			// sides ClassifyPatch walks as quad[i] to quad[i + 1].
			Polygon2D quad = new Polygon2D(5);
			quad.Points[0] = new Point2D(((PointNormalUv)vertices[patch.int_5]).U, ((PointNormalUv)vertices[patch.int_5]).V);
			quad.Points[1] = new Point2D(((PointNormalUv)vertices[patch.int_7]).U, ((PointNormalUv)vertices[patch.int_7]).V);
			quad.Points[2] = new Point2D(((PointNormalUv)vertices[patch.int_8]).U, ((PointNormalUv)vertices[patch.int_8]).V);
			quad.Points[3] = new Point2D(((PointNormalUv)vertices[patch.int_6]).U, ((PointNormalUv)vertices[patch.int_6]).V);
			quad.Points[4] = new Point2D(((PointNormalUv)vertices[patch.int_5]).U, ((PointNormalUv)vertices[patch.int_5]).V);
			quad.UpdateBoundingRect();

			polygonStatusType patchStatus = status;

			// Only Intersecting or Unknown patches are reclassified; Inside and Outside pass down
			// to the halves unchanged, as each half lies within its parent's quad.
			if (status == polygonStatusType.Intersecting || status == polygonStatusType.Unknown)
			{
				patchStatus = ClassifyPatch(quad, polygons);
			}

			if (patchStatus == polygonStatusType.Outside)
			{
				return;
			}

			if (IsPatchFlat(patch, tolerance, angleTolerance, vertices, ref angleGlobal))
			{
				// A flat patch that still crosses a loop adds no face, so its corners give no seed
				// points.
				if (patchStatus == polygonStatusType.Inside)
				{
					faces.Add(new int[] { patch.int_5, patch.int_7, patch.int_8, patch.int_6 });
				}
			}
			else
			{
				// When both directions or neither are straight the direction alternates; when only
				// bool_15 holds U becomes false, and when only bool_14 holds U becomes true, so
				// the split is made in the direction whose rows were not found straight.
				if (!patch.bool_14 && !patch.bool_15 || patch.bool_14 && patch.bool_15)
				{
					U = !U;
				}
				else if (patch.bool_15)
				{
					U = false;
				}
				else
				{
					U = true;
				}

				NurbsPatch patchU, patchV;
				SplitAndAdjust(patch, out patchU, out patchV, U, vertices);

				TessellatePatch(patchU, tolerance, angleTolerance, U, depth + 1, patchStatus, ref angleGlobal);
				TessellatePatch(patchV, tolerance, angleTolerance, U, depth + 1, patchStatus, ref angleGlobal);
			}
		}

		/// <summary>
		/// Performs one subdivision step without shared vertices: returns true with null halves
		/// when the patch is flat, otherwise picks the direction by the same rule as
		/// TessellatePatch, keeps it in bool_16, splits, and copies bool_16 to both halves so
		/// alternation continues on the next call. An angleTolerance of 0 skips the normal test, so
		/// the null vertex list is never read.
		/// </summary>
		public static bool TrySplitPatch(NurbsPatch patch, double tolerance, out NurbsPatch patchU, out NurbsPatch patchV)
		{
			patchU = null;
			patchV = null;

			double angleGlobal = 0;

			if (IsPatchFlat(patch, tolerance, 0, null, ref angleGlobal))
			{
				return true;
			}

			if (!patch.bool_14 && !patch.bool_15 || patch.bool_14 && patch.bool_15)
			{
				patch.bool_16 = !patch.bool_16;
			}
			else if (patch.bool_15)
			{
				patch.bool_16 = false;
			}
			else
			{
				patch.bool_16 = true;
			}

			SplitPatch(patch, out patchU, out patchV, patch.bool_16);

			patchU.bool_16 = patch.bool_16;
			patchV.bool_16 = patch.bool_16;

			return false;
		}

		/// <summary>
		/// Places the patch quad relative to the loops; Unknown means no corner is inside while the
		/// quad is crossed or holds the start of loop 0, so the halves are classified again. Loop 0
		/// supplies the quick bounding-box reject, and the first points of the later loops are
		/// tested for lying inside the quad.
		/// </summary>
		static polygonStatusType ClassifyPatch(Polygon2D quad, Polygon2D[] loops)
		{
			// Corners 0 and 2 are diagonally opposite, so they span the quad's bounding box.
			if (!UtilityEx.DoOverlapOrTouch(quad.Points[0], quad.Points[2], loops[0].Min, loops[0].Max))
			{
				return polygonStatusType.Outside;
			}

			Size2D size = new Size2D(quad.Min, quad.Max);

			int intersections = 0;

			// Counts crossings of every quad side with every loop segment, passing the quad's
			// size.Diagonal to Segment2D.Intersection; an Overlap returns Intersecting at once.
			for (int i = 0; i < 4; i++)
			{
				Segment2D side = new Segment2D(quad[i], quad[i + 1]);

				for (int j = 0; j < loops.Length; j++)
				{
					for (int k = 0; k < loops[j].Points.Length - 1; k++)
					{
						Point2D i0, i1;
						segmentIntersectionType type = Segment2D.Intersection(new Segment2D(loops[j].Points[k], loops[j].Points[k + 1]), side, out i0, out i1, size.Diagonal);

						if (type == segmentIntersectionType.Overlap)
						{
							return polygonStatusType.Intersecting;
						}

						if (type == segmentIntersectionType.Intersect || type == segmentIntersectionType.Touch || type == segmentIntersectionType.EndPoint)
						{
							intersections++;
						}
					}
				}
			}

			int insideCorners = 0;

			for (int i = 0; i < 4; i++)
			{
				if (Utility.PointInPolygon(quad[i], (IList<Polygon2D>)loops))
				{
					insideCorners++;
				}
			}

			Point2D firstLoopPoint = loops[0].Points[0];

			// No corner inside but a crossing, or loop 0 starting inside the quad, gives Unknown.
			if (insideCorners == 0 && (intersections > 0 || Utility.PointInPolygon(firstLoopPoint, (IList<Point2D>)quad.Points)))
			{
				return polygonStatusType.Unknown;
			}

			// A later loop starting inside the quad makes it Intersecting, even with all four
			// corners inside.
			for (int i = 1; i < loops.Length; i++)
			{
				if (Utility.PointInPolygon(loops[i].Points[0], (IList<Point2D>)quad.Points))
				{
					return polygonStatusType.Intersecting;
				}
			}

			// Four corners inside with no crossing is the only Inside result.
			if (insideCorners == 4)
			{
				return intersections > 0 ? polygonStatusType.Intersecting : polygonStatusType.Inside;
			}

			if (intersections > 0 && insideCorners == 0 && !Utility.PointInPolygon((quad[0] + quad[2]) / 2.0, (IList<Point2D>)loops[0].Points))
			{
				return polygonStatusType.Outside;
			}

			if (insideCorners > 0)
			{
				return polygonStatusType.Intersecting;
			}

			return polygonStatusType.Outside;
		}

		/// <summary>
		/// Seeds interior points by subdivision: resets the shared lists, creates the four root
		/// corners as vertices 0 to 3, runs TessellatePatch from Unknown with U true, and adds
		/// corners of the resulting faces, scaled by ratioU and ratioV, to polygon with constraint
		/// edges.
		/// </summary>
		void ProcessSurfBase(Surface surface, double tolerance, double angleTolerance, IList<Polygon2D> loops, IPolygon polygon, double ratioU, double ratioV, IList<Segment2D> hSegments, IList<Segment2D> vSegments, bool noCornerSplits, bool trimmed)
		{
			if (loops != null)
			{
				try
				{
					polygons = loops.ToArray();
					polygons[0].UpdateBoundingRect();
				}
				catch (Exception)
				{
					loops = null;
				}
			}

			NurbsPatch patch = surface.method_147();

			vertices = new List<Point3D>();
			tessTriangles = new List<IndexTriangle>();
			faces = new List<int[]>();

			// All flags start false, so IsPatchFlat tests every edge of the root patch.
			patch.bool_14 = false;
			patch.bool_15 = false;
			patch.bool_11 = false;
			patch.bool_12 = false;
			patch.bool_9 = false;
			patch.bool_10 = false;

			// Vertices 0 to 3 sit at Pw indices (0,0), (method_120(),0), (0,method_121()) and
			// (method_120(),method_121()) with the matching domain bounds.
			patch.int_5 = NewVertex(patch, 0, 0, patch.DomainU.Low, patch.DomainV.Low, vertices);
			patch.int_7 = NewVertex(patch, patch.method_120(), 0, patch.DomainU.High, patch.DomainV.Low, vertices);
			patch.int_6 = NewVertex(patch, 0, patch.method_121(), patch.DomainU.Low, patch.DomainV.High, vertices);
			patch.int_8 = NewVertex(patch, patch.method_120(), patch.method_121(), patch.DomainU.High, patch.DomainV.High, vertices);

			double angleGlobal = 0;

			TessellatePatch(patch, tolerance, angleTolerance, true, 0, polygonStatusType.Unknown, ref angleGlobal);

			PointNormalUv[] points = new PointNormalUv[vertices.Count];

			for (int i = 0; i < vertices.Count; i++)
			{
				points[i] = (PointNormalUv)vertices[i];
			}

			List<PointNormalUv> cleaned;
			Utility.CleanQuads(faces, points, out cleaned);

			// A cleaned vertex whose index is −1 has no polygon point yet; the first face reaching
			// it adds the point and stores its position, so a shared corner is added once. Only
			// the first three entries of a face are read.
			foreach (int[] face in faces)
			{
				PointNormalUv p0 = cleaned[face[0]];
				if (p0.index == -1)
				{
					p0.index = polygon.Points.Count;
					polygon.Points.Add(new TriangleNet.Geometry.Vertex(p0.U * ratioU, p0.V * ratioV));
				}

				PointNormalUv p1 = cleaned[face[1]];
				if (p1.index == -1)
				{
					p1.index = polygon.Points.Count;
					polygon.Points.Add(new TriangleNet.Geometry.Vertex(p1.U * ratioU, p1.V * ratioV));
				}

				PointNormalUv p2 = cleaned[face[2]];
				if (p2.index == -1)
				{
					p2.index = polygon.Points.Count;
					polygon.Points.Add(new TriangleNet.Geometry.Vertex(p2.U * ratioU, p2.V * ratioV));
				}

				// Two sides of each quad, p0–p1 and p1–p2, become constraint edges.
				polygon.Segments.Add(new TriangleNet.Geometry.Edge(p0.index, p1.index));
				polygon.Segments.Add(new TriangleNet.Geometry.Edge(p1.index, p2.index));
			}
		}

		/// <summary>
		/// Loops are in surface (u, v) parameters: they are multiplied by localRatioU and
		/// localRatioV for triangulation, and CalculateVertexNormals divides by the same ratios
		/// before evaluating.
		/// </summary>
		public void Tessellate(Surface surface, double approx, double angleTolerance, IList<Polygon2D> loops, ICurve[] icurveArray)
		{
			List<Polygon2D> validLoops = new List<Polygon2D>();

			// get polygons from the surface, including holes
			Point2D diagonalMax = Point2D.MaxValue;
			Point2D diagonalMin = Point2D.MinValue;

			foreach (Polygon2D polygon2D in loops)
			{
				// A loop is kept when it spans more than 1e-4 of method_124() in both X and Y, has
				// more than two points, and either has over 256 points or does not self-intersect;
				// loops over 256 points skip the self-intersection test.
				if (polygon2D.Size.X / surface.method_124().X > 0.0001 && polygon2D.Size.Y / surface.method_124().Y > 0.0001 && polygon2D.Points.Length > 2 && (polygon2D.Points.Length > 256 || !polygon2D.IsSelfIntersecting()))
				{
					validLoops.Add(polygon2D);

					// diagonalMax starts at Point2D.MaxValue and collects the smallest Min
					// coordinates, diagonalMin the largest Max coordinates, so size spans all kept
					// loops.
					if (polygon2D.Min.X < diagonalMax.X)
					{
						diagonalMax.X = polygon2D.Min.X;
					}

					if (polygon2D.Min.Y < diagonalMax.Y)
					{
						diagonalMax.Y = polygon2D.Min.Y;
					}

					if (polygon2D.Max.X > diagonalMin.X)
					{
						diagonalMin.X = polygon2D.Max.X;
					}

					if (polygon2D.Max.Y > diagonalMin.Y)
					{
						diagonalMin.Y = polygon2D.Max.Y;
					}
				}
			}

			Size2D size = new Size2D(diagonalMax, diagonalMin);

			// With no usable loop the surface gets empty arrays and nothing is triangulated.
			if (validLoops.Count == 0)
			{
				surface.point3D_0 = new Point3D[0];
				surface._triangles = new IndexTriangle[0];
				
				return;
			}

			// The default ratios map the loops' method_124() range onto actualDomain; for example
			// actualDomain.X = 10 and method_124().X = 2 give localRatioU = 5.
			Size2D actualDomain = Surface.smethod_212(surface);

			// default to polygon ratios
			double localRatioU = actualDomain.X / surface.method_124().X;
			double localRatioV = actualDomain.Y / surface.method_124().Y;
			
			// After a ratio change, one scaled extent is at least this many times the other.
			double loftedSurfacesMaxRatio = 20;
			
			// flag for tweaking the polygons
			bool polygonRatiosTweaked = false;

			// Cylindrical surfaces and tabulated ones with a curved directrix skip the control-net
			// test and take the else branch, which always stretches U.
			if (!(surface is CylindricalSurface) && (!(surface is TabulatedSurface) || UtilityEx.IsLine(((TabulatedSurface)surface).Directrix)))
			{
				// One normal per cell, from the cell's edge vectors Pw[i+1,j] − Pw[i,j] and
				// Pw[i,j+1] − Pw[i,j]; a double_0 below 0.2 from NormalStatistics counts as nearly
				// flat and skips the isocurve tests.
				Point3D[] controlNormals = new Point3D[surface.method_120() * surface.method_121()];
				int count = 0;

				for (int j = 0; j < surface.method_123() - 1; j++)
				{
					for (int i = 0; i < surface.method_122() - 1; i++)
					{
						Point3D p0 = surface.Pw[i, j].Euclid;
						Point3D p1 = surface.Pw[i + 1, j].Euclid;
						Point3D p2 = surface.Pw[i, j + 1].Euclid;

						Vector3D normal = Vector3D.Cross(Vector3D.Subtract(p1, p0), Vector3D.Subtract(p2, p0));
						normal.Normalize();

						controlNormals[count++] = normal;
					}
				}

				bool nearlyFlat = NormalStatistics.smethod_0(controlNormals.ToList()).double_0 < 0.2;

				bool ruledU = false;
				bool ruledV = false;

				if (!nearlyFlat)
				{
					ruledU = AreUIsocurvesLinear(surface);
					ruledV = AreVIsocurvesLinear(surface);
				}

				// When all U isocurves are straight, the V ratio is raised so the scaled V extent
				// is at least 20 times the scaled U extent. Example: size = (1,1), localRatioU =
				// 5, actualDomain = (10,10) give localU = 5, localV = 5 raised to 100, and
				// localRatioV = 100.
				if (ruledU)
				{
					double localU = size.X * localRatioU;
					double localV = (actualDomain.Y * localU) / actualDomain.X;

					double maxSplinesRatioForLoft = localU * loftedSurfacesMaxRatio;

					if (localV < maxSplinesRatioForLoft)
					{
						localV = maxSplinesRatioForLoft;
					}
						
					localRatioV = localV / size.Y;

					// A tweaked ratio keeps ProcessSurfBase from running later.
					polygonRatiosTweaked = true;
				}
				else if (ruledV)
				{
					// Mirror case for straight V isocurves: the U ratio is raised instead.
					double localV = size.Y * localRatioV;
					double localU = (actualDomain.X * localV) / actualDomain.Y;

					double maxSplinesRatioForLoft = localV * loftedSurfacesMaxRatio;

					if (localU < maxSplinesRatioForLoft)
					{
						localU = maxSplinesRatioForLoft;
					}
						
					localRatioU = localU / size.X;

					polygonRatiosTweaked = true;
				}
			}
			else
			{
				double localV = size.Y * localRatioV;
				double localU = (actualDomain.X * localV) / actualDomain.Y;

				double maxSplinesRatioForLoft = localV * loftedSurfacesMaxRatio;

				if (localU < maxSplinesRatioForLoft)
				{
					localU = maxSplinesRatioForLoft;
				}
					
				localRatioU = localU / size.X;
			}

			// Loop edges with equal X at both ends go to V_Segment2DList, those with equal Y to
			// segment2DList; ProcessLoftedSurfaces drops grid points lying on them.
			List<Segment2D> segment2DList = new List<Segment2D>();
			List<Segment2D> V_Segment2DList = new List<Segment2D>();
			for (int i = 0; i < validLoops.Count; i++)
			{
				for (int j = 0; j < validLoops[i].Points.Length - 1; j++)
				{
					Segment2D segment2D = new Segment2D(validLoops[i].Points[j], validLoops[i].Points[j + 1]);

					if (Utility.Compare(segment2D.P0.X, segment2D.P1.X) == 0)
					{
						V_Segment2DList.Add(segment2D);
					}
					else if (Utility.Compare(segment2D.P0.Y, segment2D.P1.Y) == 0)
					{
						segment2DList.Add(segment2D);
					}
				}
			}

			// Each loop point is cast to Surface.PolygonPoint to keep its TrimCurveIndex for
			// EnrichTrimEdges; the scaled copies go to newPolygons while validLoops stay unscaled
			// for ProcessSurfBase.
			Polygon2D[] newPolygons = new Polygon2D[validLoops.Count];
			// scaling up polygons according to the computed ratios
			for (int i = 0; i < validLoops.Count; i++)
			{
				newPolygons[i] = new Polygon2D(validLoops[i].VertexCount);
				for (int j = 0; j < validLoops[i].VertexCount; j++)
				{
					Surface.PolygonPoint point = (Surface.PolygonPoint)validLoops[i].Points[j];
					Surface.PolygonPoint scaledPoint = new Surface.PolygonPoint(point.X * localRatioU, point.Y * localRatioV, point.TrimCurveIndex);
					newPolygons[i].Points[j] = scaledPoint;
				}
				
				newPolygons[i].UpdateBoundingRect();
			}

			try
			{
            	IMesh triMesh;
				TriangleNet.Geometry.Polygon polygon = new TriangleNet.Geometry.Polygon();
				
				// flag1 is true for an untrimmed surface or one with a single convex loop;
				// ProcessLoftedSurfaces adds grid edges only when it is false.
				bool flag0 = surface.IsTrimmed;

				bool flag1 = !flag0 || (flag0 && validLoops.Count == 1 && validLoops[0].IsConvex());

				if (surface is SphericalSurface sphericalSurface)
				{
					// number of segments calculation		
					int nSegmentsU;
					int nSegmentsV;

					double surfaceAngle = (surface as SphericalSurface).Generatrix is Arc
						? ((Arc)(surface as SphericalSurface).Generatrix).AngleInRadians
						: 2 * Math.PI;


					if (surface is ToroidalSurface toroidalSurface)
					{
						// For a torus the U count uses MajorRadius + MinorRadius over Angle.Length
						// and the V count uses MinorRadius over the generatrix angle, both with
						// half of approx.
						nSegmentsU = Utility.NumberOfSegments(toroidalSurface.MajorRadius + toroidalSurface.MinorRadius, toroidalSurface.Angle.Length, approx / 2, Math.PI / 4);

						// Here we don't use the toroidalSurface.Angle.Length but the angle between the generatrix surface start and end
						nSegmentsV = Utility.NumberOfSegments(toroidalSurface.MinorRadius, surfaceAngle, approx / 2, Math.PI / 4);

						// a1 and a2 are scaled step lengths; when one exceeds 20 times the other,
						// that direction's count is raised so its step falls to about 20 times the
						// other. Example: a scaled U span of 10 with nSegmentsU = 2 gives a1 = 5;
						// with a2 = 0.1 the limit is 2 and nSegmentsU becomes 5.
						double a1 = (((SphericalSurface)surface).Angle.Length * localRatioU) / nSegmentsU;
						double a2 = (surfaceAngle * localRatioV) / nSegmentsV;

						if (a1 > loftedSurfacesMaxRatio * a2)
							nSegmentsU = (int)((((SphericalSurface)surface).Angle.Length * localRatioU) / (loftedSurfacesMaxRatio * a2));
						else if (a2 > loftedSurfacesMaxRatio * a1)
							nSegmentsV = (int)((surfaceAngle * localRatioV) / (loftedSurfacesMaxRatio * a1));
						
					}
					else
					{
						// A sphere gets one more U segment than NumberOfSegments returns.
						nSegmentsU = Utility.NumberOfSegments(sphericalSurface.Radius, sphericalSurface.Angle.Length, approx / 2, Math.PI / 4) + 1;
						nSegmentsV = Utility.NumberOfSegments(sphericalSurface.Radius, surfaceAngle, approx / 2, Math.PI / 4);
					}

					ProcessLoftedSurfaces(surface, localRatioU, localRatioV, V_Segment2DList, segment2DList, polygon, newPolygons, icurveArray, nSegmentsU, nSegmentsV, flag1, flag0);
				}
				else
				{
					// Subdivision seeding runs only with untouched ratios and a surface that is
					// exactly Surface, or exactly RevolvedSurface with DegreeV above 1; any other
					// non-spherical surface gets no interior seed points.
					if (!polygonRatiosTweaked && (surface.GetType() == typeof(Surface) || (surface.GetType() == typeof(RevolvedSurface) && surface.DegreeV > 1)))
					{
						ProcessSurfBase(surface, approx, angleTolerance, validLoops, polygon, localRatioU, localRatioV, segment2DList, V_Segment2DList, flag1, flag0);
					}
				}
				
				// Trim edges get their extra points before the loops become contours, so those
				// points are contour vertices.
				EnrichTrimEdges(surface, newPolygons, icurveArray, localRatioU, localRatioV);
				
				// set up polygon
				ProcessPolygon(polygon, newPolygons);
            
				TriangleNet.Meshing.ConstraintOptions constraints = new TriangleNet.Meshing.ConstraintOptions();

			    constraints.SegmentSplitting = 2;
			    triMesh = polygon.Triangulate(constraints); // triangulate
				
				// set up triangles
				tessTriangles = new List<IndexTriangle>(triMesh.Triangles.Count);

				// P0, P1 and P2 are used directly as indices into the local vertices array built
				// next, which is filled in the order triMesh.Vertices enumerates and hides the
				// field of the same name.
				foreach (TriangleNet.Topology.Triangle triangle in triMesh.Triangles)
				{
					tessTriangles.Add(new IndexTriangle(triangle.P0, triangle.P1, triangle.P2));
				}
				
				// set up vertices
				Point2D[] vertices = new Point2D[triMesh.Vertices.Count];

			    int g = 0;
			    foreach (TriangleNet.Geometry.Vertex v in triMesh.Vertices)
			    {
			        vertices[g++] = new Point2D(v.X, v.Y);
			    }
				
				// Vertex slots start null; CalculateVertexNormals creates each one the first time
				// a triangle refers to it.
				surface.Vertices = new Point3D[vertices.Length];

			    // With a top or bottom edge, triangles with two equal 3D corners are dropped and
			    // normals at those edge points are checked by ProcTriangle.
			    bool keepFlatParts = surface.topEdge != null || surface.bottomEdge != null;
			    // Walking backwards keeps RemoveAt from shifting triangles not yet visited.
			    for (int i = tessTriangles.Count - 1; i > -1; i--)
			    {
			        IndexTriangle tessTriangle = tessTriangles[i];

					// get vertex normals
			        Vector3D[] normalArray = new Vector3D[3];

			        normalArray[0] = CalculateVertexNormals(tessTriangle.V1, vertices, surface, localRatioU, localRatioV);
			        normalArray[1] = CalculateVertexNormals(tessTriangle.V2, vertices, surface, localRatioU, localRatioV);
			        normalArray[2] = CalculateVertexNormals(tessTriangle.V3, vertices, surface, localRatioU, localRatioV);
			        if (keepFlatParts)
			        {
			            Point3D point3D_ = surface.Vertices[tessTriangle.V1];
			            Point3D point3D_2 = surface.Vertices[tessTriangle.V2];
			            Point3D point3D_3 = surface.Vertices[tessTriangle.V3];
			            if (point3D_ == point3D_2 || point3D_2 == point3D_3 || point3D_3 == point3D_)
			            {
			                tessTriangles.RemoveAt(i);
			                continue;
			            }
			        }

			        // On a cone, a corner with degenerate tangents (null normal) takes the first
			        // non-null normal of the same triangle; if all three are null, First throws
			        // and the catch leaves an empty mesh.
			        if (surface is ConicalSurface)
			        {
			            Vector3D vector3D000 = normalArray.First(v => v != null);
			            for (int l = 0; l < 3; l++)
			            {
			                if (normalArray[l] == null)
			                {
			                    switch (l)
			                    {
			                        case 0:
									{
			                            ((PointNormalUv)surface.Vertices[tessTriangle.V1]).Nx = vector3D000.X;
			                            ((PointNormalUv)surface.Vertices[tessTriangle.V1]).Ny = vector3D000.Y;
			                            ((PointNormalUv)surface.Vertices[tessTriangle.V1]).Nz = vector3D000.Z;
			                            break;
									}
			                        case 1:
									{
			                            ((PointNormalUv)surface.Vertices[tessTriangle.V2]).Nx = vector3D000.X;
			                            ((PointNormalUv)surface.Vertices[tessTriangle.V2]).Ny = vector3D000.Y;
			                            ((PointNormalUv)surface.Vertices[tessTriangle.V2]).Nz = vector3D000.Z;
			                            break;
									}
			                        case 2:
									{
			                            ((PointNormalUv)surface.Vertices[tessTriangle.V3]).Nx = vector3D000.X;
			                            ((PointNormalUv)surface.Vertices[tessTriangle.V3]).Ny = vector3D000.Y;
			                            ((PointNormalUv)surface.Vertices[tessTriangle.V3]).Nz = vector3D000.Z;
			                            break;
									}
			                    }
			                }
			            }
			        }
			        else if (keepFlatParts)
			        {
			            ProcTriangle(surface.bottomEdge, tessTriangle, surface);
			            ProcTriangle(surface.topEdge, tessTriangle, surface);
			        }
			    }

			    surface._triangles = tessTriangles.ToArray();
			    // Edge-split refinement runs only when both int_3 and q exceed 1.
			    if (surface.int_3 > 1 && surface.q > 1)
			    {
			        SmoothLargestTriangle(ref surface.point3D_0, ref surface._triangles, localRatioU, localRatioV, surface, angleTolerance);
			    }

				Point3D[] compactedVertices;
			    // Compact produces the vertex array that replaces point3D_0.
			    Utility.Compact(surface.Vertices, surface.Triangles, out compactedVertices);
			    surface.point3D_0 = compactedVertices;
			}
			catch (Exception)
			{
				// Any failure in triangulation or evaluation leaves the surface with no vertices
				// and no triangles.
				surface.point3D_0 = new Point3D[0];
				surface._triangles = new IndexTriangle[0];
			}
		}

		/// <summary>
		/// For each corner equal to point3D_0 (none when it is null), the normal is reversed
		/// whenever its angle to another corner's normal exceeds 1.5707963267948966 radians. The
		/// two comparisons run in turn, so the second sees the normal as the first left it, and a
		/// second flip can undo the first.
		/// </summary>
		static void ProcTriangle(Point3D point3D_0, IndexTriangle indexTriangle_0, Surface surface)
		{
			int[] array = indexTriangle_0.ToArray();
			for (int i = 0; i < 3; i++)
			{
				PointNormalUv pointNormalUv = (PointNormalUv)surface.Vertices[array[i]];
				if (!(point3D_0 == null || pointNormalUv != point3D_0))
				{
					for (int j = 0; j < 3; j++)
					{
						if (j != i)
						{
							PointNormalUv pointNormalUv2 = (PointNormalUv)surface.Vertices[array[j]];
							if (Vector3D.AngleBetween(pointNormalUv.Normal, pointNormalUv2.Normal) > 1.5707963267948966)
							{
								pointNormalUv.Nx = -pointNormalUv.Nx;
								pointNormalUv.Ny = -pointNormalUv.Ny;
								pointNormalUv.Nz = -pointNormalUv.Nz;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Adds each loop as a Triangle.NET contour without its last point, which closes the loop;
		/// contour i gets marker i, every loop after the first is added as a hole, and IsConvex is
		/// passed through.
		/// </summary>
		static void ProcessPolygon(TriangleNet.Geometry.Polygon polygon, IList<Polygon2D> list)
		{

			for (int i = 0; i < list.Count; i++)
			{
				Polygon2D Polygon2D = list[i];
				int num = Polygon2D.Points.Length;
				TriangleNet.Geometry.Vertex[] array = new TriangleNet.Geometry.Vertex[num - 1];
				for (int j = 0; j < num - 1; j++)
				{
					Point2D point = Polygon2D.Points[j];
					array[j] = new TriangleNet.Geometry.Vertex(point.X, point.Y);
				}
				polygon.AddContour(array, i, i != 0, Polygon2D.IsConvex());
			}
		}

		/// <summary>
		/// Refines the mesh by splitting, each pass, the shared edge whose end normals differ most.
		/// Each pass rebuilds the edge lists and considers only edges with a second triangle (Dad
		/// not −1) whose two triangles are both well shaped; the best edge is split at its (u, v)
		/// midpoint when its angle exceeds angleTolerance, the new point is evaluated with
		/// method_99, and two triangles become four.
		/// </summary>
		static void SmoothLargestTriangle(ref Point3D[] points, ref IndexTriangle[] triangles, double ratioU, double ratioV, Surface surface, double angleTolerance)
		{
			// The non-short-circuit & decrements the counter at every check, so at most iterations
			// + 1 passes run; 10 points give iterations = 3 and up to 4 passes, and a pass without
			// a split ends the loop.
			int iterations = (int)Math.Sqrt(points.Length);
			bool split;

			do
			{
				split = false;

				LinkedList<SharedEdge>[] edges;
				Utility.GetEdgesWithoutDuplicates(triangles, points.Length, out edges);

				double maxAngle = double.MinValue;
				SharedEdge bestEdge = null;
				int bestVertex = -1;

				for (int i = 0; i < edges.Length; i++)
				{
					foreach (SharedEdge edge in edges[i])
					{
						if (edge.Dad == -1)
						{
							continue;
						}

						if (!IsWellShaped(points, triangles, ratioU, ratioV, edge.Mum) || !IsWellShaped(points, triangles, ratioU, ratioV, edge.Dad))
						{
							continue;
						}

						PointNormalUv start = (PointNormalUv)points[i];
						PointNormalUv end = (PointNormalUv)points[edge.V2];

						double angle = Vector3D.AngleBetween(start.Normal, end.Normal);

						if (angle > maxAngle)
						{
							maxAngle = angle;
							bestEdge = edge;
							bestVertex = i;
						}
					}
				}

				if (!ReferenceEquals(bestEdge, null) && maxAngle > angleTolerance)
				{
					int v1 = bestVertex;
					int v2 = bestEdge.V2;

					// The vertices opposite the edge are read before the two triangle entries are
					// overwritten.
					int mumOpposite = OppositeVertex(v1, v2, triangles[bestEdge.Mum]);
					int dadOpposite = OppositeVertex(v1, v2, triangles[bestEdge.Dad]);

					int newIndex = points.Length;
					Array.Resize(ref points, newIndex + 1);

					PointNormalUv start = (PointNormalUv)points[v1];
					PointNormalUv end = (PointNormalUv)points[v2];

					Point2D mid = new Segment2D(new Point2D(start.U, start.V), new Point2D(end.U, end.V)).MidPoint;

					Point3D point;
					Vector3D tanU, tanV, normal;
					surface.method_99(mid.X, mid.Y, out point, out tanU, out tanV, out normal);

					points[newIndex] = new PointNormalUv(point.X, point.Y, point.Z, mid.X, mid.Y);
					((PointNormalUv)points[newIndex]).Nx = normal.X;
					((PointNormalUv)points[newIndex]).Ny = normal.Y;
					((PointNormalUv)points[newIndex]).Nz = normal.Z;

					int triangleCount = triangles.Length;
					Array.Resize(ref triangles, triangleCount + 2);

					// The Mum and Dad entries are reused and two are appended: (v1, new,
					// dadOpposite), (dadOpposite, new, v2), (v1, mumOpposite, new), (new,
					// mumOpposite, v2), which together cover both original triangles.
					SetTriangle(points, triangles, bestEdge.Mum, v1, newIndex, dadOpposite);
					SetTriangle(points, triangles, bestEdge.Dad, dadOpposite, newIndex, v2);
					SetTriangle(points, triangles, triangleCount, v1, mumOpposite, newIndex);
					SetTriangle(points, triangles, triangleCount + 1, newIndex, mumOpposite, v2);

					split = true;
				}
			}
			while (iterations-- > 0 & split);
		}

		/// <summary>
		/// Rejects slivers by abc / (8(s−a)(s−b)(s−c)) in scaled (u, v), which equals circumradius
		/// over twice the inradius: 1 for an equilateral triangle (side 1: s = 1.5, 1 / (8·0.125) =
		/// 1) and growing as it flattens. A triangle passes below 1000; a zero denominator gives
		/// infinity or NaN, which fails.
		/// </summary>
		static bool IsWellShaped(Point3D[] points, IndexTriangle[] triangles, double ratioU, double ratioV, int triangleIndex)
		{
			PointNormalUv a = (PointNormalUv)points[triangles[triangleIndex].V1];
			PointNormalUv b = (PointNormalUv)points[triangles[triangleIndex].V2];
			PointNormalUv c = (PointNormalUv)points[triangles[triangleIndex].V3];

			Point2D pa = new Point2D(a.U * ratioU, a.V * ratioV);
			Point2D pb = new Point2D(b.U * ratioU, b.V * ratioV);
			Point2D pc = new Point2D(c.U * ratioU, c.V * ratioV);

			double ab = new Vector2D(pa, pb).Length;
			double bc = new Vector2D(pb, pc).Length;
			double ca = new Vector2D(pc, pa).Length;

			double s = (ab + bc + ca) / 2;

			return ab * bc * ca / (8 * (s - ab) * (s - bc) * (s - ca)) < 1000;
		}

		/// <summary>
		/// Swaps two corners when the signed (u, v) area is negative, so every rewritten triangle
		/// has the same orientation in parameter space.
		/// </summary>
		static void SetTriangle(Point3D[] points, IndexTriangle[] triangles, int index, int v1, int v2, int v3)
		{
			PointNormalUv a = (PointNormalUv)points[v1];
			PointNormalUv b = (PointNormalUv)points[v2];
			PointNormalUv c = (PointNormalUv)points[v3];

			if (Triangle.Area2D(a.U, a.V, b.U, b.V, c.U, c.V) < 0)
			{
				triangles[index] = new IndexTriangle(v1, v3, v2);
				return;
			}

			triangles[index] = new IndexTriangle(v1, v2, v3);
		}

		/// <summary>
		/// Returns the corner that is neither v1 nor v2; when V1 and V2 are both on the edge, V3 is
		/// returned unchecked.
		/// </summary>
		static int OppositeVertex(int v1, int v2, IndexTriangle triangle)
		{
			if (triangle.V1 != v1 && triangle.V1 != v2)
			{
				return triangle.V1;
			}

			if (triangle.V2 != v1 && triangle.V2 != v2)
			{
				return triangle.V2;
			}

			return triangle.V3;
		}

		/// <summary>
		/// Returns false at the first value in KnotVectorV whose IsocurveU is not linear within 1%
		/// of its length, and true for an empty vector; a value equal to the previously tested one
		/// is skipped.
		/// </summary>
		bool AreUIsocurvesLinear(Surface surface)
		{
			double lastKnot = double.MinValue;

			foreach (double knot in surface.KnotVectorV)
			{
				if (knot != lastKnot)
				{
					ICurve isocurve = surface.IsocurveU(knot);
					Segment3D segment;

					if (!isocurve.IsLinear(isocurve.Length() / 100, out segment))
					{
						return false;
					}

					lastKnot = knot;
				}
			}

			return true;
		}

		/// <summary>
		/// Same test with U and V exchanged.
		/// </summary>
		bool AreVIsocurvesLinear(Surface surface)
		{
			double lastKnot = double.MinValue;

			foreach (double knot in surface.KnotVectorU)
			{
				if (knot != lastKnot)
				{
					ICurve isocurve = surface.IsocurveV(knot);
					Segment3D segment;

					if (!isocurve.IsLinear(isocurve.Length() / 100, out segment))
					{
						return false;
					}

					lastKnot = knot;
				}
			}

			return true;
		}

		/// <summary>
		/// Returns the cached normal when the vertex exists; otherwise divides by the ratios to get
		/// (u, v), evaluates point and normal, stores a new PointNormalUv, and returns the normal
		/// only when both tangents are longer than 1e-12, else null. The stored vertex keeps the
		/// normal either way.
		/// </summary>
		Vector3D CalculateVertexNormals(int index, IList<Point2D> uvPoints, Surface surface, double ratioU, double ratioV)
		{
			if (surface.Vertices[index] != null)
			{
				return ((PointNormalUv)surface.Vertices[index]).Normal;
			}

			Point2D uv = uvPoints[index];
			Point3D point;
			double u = uv.X / ratioU;
			double v = uv.Y / ratioV;
			double vEval = v;
			Vector3D tanU, tanV, normal;

			if (!(surface is ConicalSurface) && !(surface is SphericalSurface))
			{
				surface.method_99(u, v, out point, out tanU, out tanV, out normal);
			}
			else
			{
				// move slightly away from the apex to get a valid normal
				if (surface.topEdge != null)
				{
					// The point itself is evaluated at the unshifted v below. Example: DomainV
					// length 2 with a top edge gives vEval = v − 0.002; every vertex of such a
					// surface is shifted, not only those near the edge.
					vEval -= surface.DomainV.Length * 0.001;
				}
				else if (surface.bottomEdge != null)
				{
					vEval += surface.DomainV.Length * 0.001;
				}

				surface.method_99(u, vEval, out point, out tanU, out tanV, out normal);
				point = surface.Evaluate(u, v);
			}

			surface.Vertices[index] = new PointNormalUv(point.X, point.Y, point.Z, u, v);
			((PointNormalUv)surface.Vertices[index]).Nx = normal.X;
			((PointNormalUv)surface.Vertices[index]).Ny = normal.Y;
			((PointNormalUv)surface.Vertices[index]).Nz = normal.Z;

			if (tanU.Length > 1e-12 && tanV.Length > 1e-12)
			{
				return normal;
			}

			return null;
		}

		/// <summary>
		/// Triangulates a planar surface from its loops with no interior seeding; loop 0 needs at
		/// least three points. When UtilityEx.smethod_0 accepts the edges of the first trim curve
		/// set, AddPinchTriangles strips repeated points from loop 0 first. Every vertex is placed
		/// with PointAt and gets the plane's AxisZ as normal.
		/// </summary>
		public void TriangulatePlanarSurface(PlanarSurface planarSurface, IList<Polygon2D> loops, ICurve[] icurveArray)
		{
			try
			{
				if (loops[0].Points.Length < 3)
				{
					planarSurface.point3D_0 = new Point3D[0];
					planarSurface._triangles = new IndexTriangle[0];
					return;
				}

				ICurve[] trimCurves = icurveArray[0].GetIndividualCurves();
				ICurve[] edges = new ICurve[trimCurves.Length];

				for (int i = 0; i < trimCurves.Length; i++)
				{
					edges[i] = ((TrimCurve)trimCurves[i]).Edge;
				}

				List<IndexTriangle> pinchTriangles = new List<IndexTriangle>();

				if (UtilityEx.smethod_0(edges))
				{
					// Must run before ProcessPolygon, since it rewrites loops[0].Points.
					AddPinchTriangles(loops[0], pinchTriangles);
				}

				TriangleNet.Geometry.Polygon polygon = new TriangleNet.Geometry.Polygon();

				ProcessPolygon(polygon, loops);

				TriangleNet.Meshing.ConstraintOptions constraints = new TriangleNet.Meshing.ConstraintOptions();
				constraints.SegmentSplitting = 2;

				IMesh triMesh = polygon.Triangulate(constraints);

				tessTriangles = new List<IndexTriangle>(triMesh.Triangles.Count);

				foreach (TriangleNet.Topology.Triangle triangle in triMesh.Triangles)
				{
					tessTriangles.Add(new IndexTriangle(triangle.P0, triangle.P1, triangle.P2));
				}

				// Pinch triangle indices are positions in the deduplicated loop 0 and are used
				// unchanged as mesh vertex indices.
				tessTriangles.AddRange(pinchTriangles);

				List<Point2D> uvPoints = new List<Point2D>(triMesh.Vertices.Count);

				foreach (TriangleNet.Geometry.Vertex v in triMesh.Vertices)
				{
					uvPoints.Add(new Point2D(v.X, v.Y));
				}

				planarSurface._triangles = tessTriangles.ToArray();
				planarSurface.Vertices = new Point3D[uvPoints.Count];

				for (int i = 0; i < uvPoints.Count; i++)
				{
					Point3D point = planarSurface.PointAt(uvPoints[i].X, uvPoints[i].Y);
					planarSurface.Vertices[i] = new PointNormalUv(point.X, point.Y, point.Z, uvPoints[i].X, uvPoints[i].Y);
					((PointNormalUv)planarSurface.Vertices[i]).Nx = planarSurface.Plane.AxisZ.X;
					((PointNormalUv)planarSurface.Vertices[i]).Ny = planarSurface.Plane.AxisZ.Y;
					((PointNormalUv)planarSurface.Vertices[i]).Nz = planarSurface.Plane.AxisZ.Z;
				}
			}
			catch (Exception)
			{
				planarSurface.point3D_0 = new Point3D[0];
				planarSurface._triangles = new IndexTriangle[0];
			}
		}

		/// <summary>
		/// Removes repeated points from a closed loop and records one triangle per repeat: previous
		/// unique point, earlier occurrence, and next unique index (0 for a repeat just before the
		/// closing point). Points are matched with IndexOf. Example: A, B, C, B, D, A give unique
		/// points A, B, C, D and triangle (2, 1, 3), that is C, B, D; the loop becomes A, B, C, D,
		/// A.
		/// </summary>
		void AddPinchTriangles(Polygon2D loop, List<IndexTriangle> triangles)
		{
			List<Point2D> uniquePoints = new List<Point2D>(loop.Points.Length);

			for (int i = 0; i < loop.Points.Length - 1; i++)
			{
				Point2D point = loop.Points[i];
				int index = uniquePoints.IndexOf(point);

				if (index == -1)
				{
					uniquePoints.Add(point);
				}
				else if (i < loop.Points.Length - 2)
				{
					triangles.Add(new IndexTriangle(uniquePoints.Count - 1, index, uniquePoints.Count));
				}
				else
				{
					triangles.Add(new IndexTriangle(uniquePoints.Count - 1, index, 0));
				}
			}

			uniquePoints.Add(loop.Points.First());
			loop.Points = uniquePoints.ToArray();
		}
																										
		/// <summary>
		/// Seeds a grid of points into V, the U coordinate times O and the V coordinate times Q,
		/// with N and U as segment counts; when flag0 (the caller's flag1) is false, neighbours are
		/// also joined by constraint edges. array2 holds each grid point's index in V.Points, or −1
		/// when it is skipped.
		/// </summary>
		static void ProcessLoftedSurfaces(Surface surface, double O, double Q, List<Segment2D> W, List<Segment2D> flatCurveList, IPolygon V, Polygon2D[] wholeCurveList, ICurve[] icurve_0, int N, int U, bool flag0, bool flag2)
		{
			// num and num2 start at 1; both become 0 when the surface is not toroidal and loop 0
			// has five points with sizes equal to the scaled domain. Example: N = 4 and num = 1
			// visit k = 1, 2, 3 at fractions 1/3, 2/3 and 1.
			int num = 1;
			int num2 = 1;
			if (!(surface is ToroidalSurface) && wholeCurveList[0].Points.Length == 5)
			{
				if (Utility.Compare(wholeCurveList[0].Size.X, surface.DomainU.Length * O) == 0)
				{
					if (Utility.Compare(wholeCurveList[0].Size.Y, surface.DomainV.Length * Q) == 0)
					{
						num = 0;
						num2 = 0;
					}
				}
			}

			int[,] array2 = new int[N + 1, U + 1];

			for (int j = num2; j <= U - num2; j++)
			{
				for (int k = num; k <= N - num; k++)
				{
					array2[k, j] = -1;
					Point3D point3D = new Point3D(surface.DomainU.ParameterAt((double)k / (N - num)) * O, surface.DomainV.ParameterAt((double)j / (U - num2)) * Q);

					// A point is dropped when its X matches a vertical loop edge or its Y a
					// horizontal one by Utility.AreEqual, with the scaled domain length as third
					// argument; on a trimmed surface (flag2) it must also lie inside the loops.
					bool flag = false;
					foreach (Segment2D segment2D in W)
					{
						if (Utility.AreEqual(point3D.X, segment2D.P0.X * O, (surface.DomainU.Length * O)))
						{
							flag = true;
						}
					}
					if (!flag)
					{
						foreach (Segment2D segment2D2 in flatCurveList)
						{
							if (Utility.AreEqual(point3D.Y, segment2D2.P0.Y * Q, (surface.DomainV.Length * Q)))
							{
								flag = true;
							}
						}
						if (!flag)
						{
							if (flag2)
							{
								if (Utility.PointInPolygon(point3D, wholeCurveList))
								{
									array2[k, j] = V.Points.Count;
									V.Points.Add(new TriangleNet.Geometry.Vertex(point3D.X, point3D.Y));
								}
							}
							else
							{
								array2[k, j] = V.Points.Count;
								V.Points.Add(new TriangleNet.Geometry.Vertex(point3D.X, point3D.Y));
							}

						}
					}
				}
			}

			// Edges join each point to its neighbours at k + 1 and j + 1 when both exist; on a
			// trimmed surface an edge crossing any loop is left out.
			if (!flag0)
			{
				for (int l = num2; l <= U - num2 - 1; l++)
				{
					for (int m = num; m <= N - num - 1; m++)
					{
						int a = m;
						int b = m + 1;
						int c = l;
						int d = l + 1;

						if (array2[a, c] != -1 && array2[b, c] != -1)
						{

							if (flag2)
							{
								Point2D p = new Point2D(V.Points[array2[a, c]].X, V.Points[array2[a, c]].Y);
								Point2D q = new Point2D(V.Points[array2[b, c]].X, V.Points[array2[b, c]].Y);
								Segment2D segment2D3 = new Segment2D(p, q);

								if (!wholeCurveList.Any(polygon2D => polygon2D.Intersect(segment2D3)))
								{
									V.Segments.Add(new TriangleNet.Geometry.Edge(array2[a, c], array2[b, c]));
								}

							}
							else
							{
								V.Segments.Add(new TriangleNet.Geometry.Edge(array2[a, c], array2[b, c]));
							}
						}

						if (array2[a, c] != -1 && array2[a, d] != -1)
						{
							if (flag2)
							{
								Point2D o = new Point2D(V.Points[array2[a, c]].X, V.Points[array2[a, c]].Y);
								Point2D p = new Point2D(V.Points[array2[a, d]].X, V.Points[array2[a, d]].Y);
								Segment2D segment2D4 = new Segment2D(o, p);

								if (!wholeCurveList.Any(polygon2D => polygon2D.Intersect(segment2D4)))
								{
									V.Segments.Add(new TriangleNet.Geometry.Edge(array2[a, c], array2[a, d]));
								}
							}
							else
							{
								V.Segments.Add(new TriangleNet.Geometry.Edge(array2[a, c], array2[a, d]));
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Adds points along loop segments whose trim curve is a line but whose 3D edge is not.
		/// Only segments whose start carries a TrimCurveIndex and whose trim curve is not
		/// dontEnrich are handled. Points go into list right after the current point, Points is
		/// replaced by list, and i moves past them so the next iteration reaches the old next
		/// point.
		/// </summary>
		internal static void EnrichTrimEdges(Surface surface, IList<Polygon2D> loops, ICurve[] icurve_0, double O, double Q)
		{
			// for every p-curve loop
			foreach (Polygon2D wholeCurve in loops)
			{
				List<Point2D> list = new List<Point2D>(wholeCurve.Points);
				for (int i = 0; i < wholeCurve.Points.Length - 1; i++)
				{
					Surface.PolygonPoint v = (Surface.PolygonPoint)wholeCurve.Points[i];
					Surface.PolygonPoint vv = (Surface.PolygonPoint)wholeCurve.Points[i + 1];

					if (v.TrimCurveIndex == -1) continue;

					Segment2D segment2D = new Segment2D(v, vv);
					Point2D p0 = segment2D.P0;
					Point2D p = segment2D.P1;

					TrimCurve pd_curve = PDScurveFromPolygonIndex(icurve_0, v);
					
					if (!pd_curve.dontEnrich && UtilityEx.IsLine(pd_curve) && !UtilityEx.IsLine(pd_curve.Edge))
					{
						// Except on cones, an edge whose Vertices are null or hold one point is
						// left alone.
						if (!(surface is ConicalSurface) && (((Entity)pd_curve.Edge).Vertices == null || ((Entity)pd_curve.Edge).Vertices.Length == 1))
						{
							continue;
						}

						ICurve edge = pd_curve.Edge;
						// num5 is passed to the Project calls below as their second argument.
						double num5 = Surface.smethod_81(Surface.smethod_77(new ICurve[]{edge}));
						bool flag = false;
						
						// fullAngleU holds the Y span and fullAngleV the X span; for a Circle edge
						// the larger span forces flag3 (X span larger) or flag7 (Y span larger)
						// true.
						double fullAngleU = Math.Abs(p.Y - p0.Y);
						double fullAngleV = Math.Abs(p.X - p0.X);
						
						bool flag3 = (!(edge is Circle) || fullAngleV <= fullAngleU) ? UtilityEx.smethod_3(p0.Y, p.Y, surface.DomainV.Length * Q) : true;
						// flag4 and flag5 test the start Y against the scaled DomainV low and high
						// bounds with UtilityEx.smethod_5.
						bool flag4 = UtilityEx.smethod_5(p0.Y, surface.DomainV.Low * Q, surface.DomainV.Length * Q);
						bool flag5 = UtilityEx.smethod_5(p0.Y, surface.DomainV.High * Q, surface.DomainV.Length * Q);

						if (flag3)
						{
							// On a V bound that has a top or bottom edge, nine points at fractions
							// 0.1 to 0.9 of the segment are inserted.
							if ((flag5 && surface.topEdge != null) || (flag4 && surface.bottomEdge != null))
							{
								Point2D[] array = new Point2D[9];
								for (int j = 1; j < 10; j++)
								{
									Point2D pointAt = segment2D.PointAt(j / 10.0);
									array[j-1] = new Point2D(pointAt.X, pointAt.Y);
								}
								if (array.Length > 0)
								{
									list.InsertRange(i + 1, array);
									wholeCurve.Points = list.ToArray();
									i += array.Length;
									flag = true;
								}
							}
						}
						// A V seam with the segment on a V bound adds projected edge points with V
						// held fixed, even after the evenly spaced ones.
						bool flag6 = flag4 | flag5;
						if (surface.SeamV != null & flag3 & flag6 && !UtilityEx.IsLine(edge))
						{
							Point2D[] array2 = ProcTrimCurveFlat(surface, edge, segment2D, v, p0.Y, num5, O, Q);
							if (array2.Length > 0)
							{
								list.InsertRange(i + 1, array2);
								wholeCurve.Points = list.ToArray();
								i += array2.Length;
								flag = true;
							}
						}
						bool flag7 = (!(edge is Circle) || fullAngleU <= fullAngleV) ? UtilityEx.smethod_3(p0.X, p.X, surface.DomainU.Length * O) : true;
						bool flag8 = UtilityEx.smethod_5(p0.X, (surface.DomainU.Low * O), (surface.DomainU.Length * O)) || UtilityEx.smethod_5(p0.X, (surface.DomainU.High) * O, (surface.DomainU.Length) * O);
						// The U seam case runs only when nothing was inserted yet and adds
						// projected points with U held fixed.
						if (surface.SeamU != null & flag7 & flag8 && !flag)
						{
							if (!UtilityEx.IsLine(edge))
							{
								Point2D[] array3 = ProcTrimCurveFlatV(surface, edge, segment2D, v, p0.X, num5, O, Q);
								if (array3.Length > 0)
								{
									list.InsertRange(i + 1, array3);
									wholeCurve.Points = list.ToArray();
									i += array3.Length;
									flag = true;
								}
							}
							else
							{
								flag = true;
							}
						}
						// Otherwise a segment with flag3 or flag7 gets general projected points;
						// any other segment advances i by the edge's vertex count minus 2.
						if (!flag)
						{
							if (flag3 | flag7)
							{
								Point2D[] array4 = ProcTrimCurveNFlat(surface, edge, segment2D, v, num5, flag3, O, Q);
								if (array4.Length != 0)
								{
									list.InsertRange(i + 1, array4);
									wholeCurve.Points = list.ToArray();
									i += array4.Length;
								}
							}
							else
							{
								i += ((Entity)edge).Vertices.Length - 2;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Projects the 3D edge's vertices 1 to count − 2 onto the surface, then pins one parameter
		/// to the segment start: V when flag3, U otherwise. A point is kept only if it projects
		/// strictly inside the segment. A failed first projection is redone with the overload that
		/// also returns vector2D; a kept point whose vector2D turns more than 0.5235987755982988
		/// radians from the segment tangent is reprojected and dropped if no longer in range.
		/// Duplicates are removed at the end.
		/// </summary>
		static Point2D[] ProcTrimCurveNFlat(Surface surface, ICurve icurve_0, Segment2D segment2D_0, Surface.PolygonPoint a, double ch, bool flag3, double atC, double ati)
		{
			Point3D[] array = ((Entity)icurve_0).Vertices;
			int num = array.Length;
			List<Point2D> list = new List<Point2D>(num);
			double p;
			double p2;
			double num2 = a.X / atC;
			double num3 = a.Y / ati;
			Vector2D vector2D = null;
			// When true, each projection is seeded with the previous result, beginning from the
			// segment start divided by the ratios.
			bool flag = SkipFindApproximate(surface);
			
			for (int j = 1; j < num - 1; j++)
			{
				bool flag2;
				if (flag)
				{
					flag2 = surface.Project(array[j], ch, false, num2, num3, out p, out p2, out vector2D);
				}
				else
				{
					flag2 = surface.Project(array[j], ch, false, out p, out p2);
				}
				if (flag3)
				{
					p2 = a.Y / ati;
				}
				else
				{
					p = a.X / atC;
				}
				Point2D point2D = new Point2D(p * atC, p2 * ati);
				bool flag4 = Inrange(segment2D_0.Project(point2D));
				if (!flag2)
				{
					surface.Project(array[j], ch, false, out p, out p2, out vector2D);
					if (flag3)
					{
						p2 = a.Y / ati;
					}
					else
					{
						p = a.X / atC;
					}
					point2D = new Point2D(p * atC, p2 * ati);
					flag4 = Inrange(segment2D_0.Project(point2D));
				}
				num2 = p;
				num3 = p2;
				if (flag4)
				{
					if (vector2D != null)
					{
						vector2D.Normalize();
						if (Vector2D.AngleBetween(segment2D_0.Tan(), vector2D) > 0.5235987755982988)
						{
							
							surface.Project(array[j], ch, false, out p, out p2, out vector2D);
							if (flag3)
							{
								p2 = a.Y / ati;
							}
							else
							{
								p = a.X / atC;
							}
							point2D = new Point2D(p * atC, p2 * ati);
							flag4 = Inrange(segment2D_0.Project(point2D));
							if (!flag4)
							{
								continue;
							}
						}
					}
					list.Add(point2D);
				}
			}
			if (list.Count > 1)
			{
				list = new List<Point2D>(Utility.RemoveDuplicates(list));
			}
			return list.ToArray();
		}

		/// <summary>
		/// True for a plain Surface or a TabulatedSurface that is not IsOrtogonal; callers then use
		/// the seeded Project overload.
		/// </summary>
		static bool SkipFindApproximate(Surface surface)
		{
			return surface.GetType() == typeof(Surface) || (surface.GetType() == typeof(TabulatedSurface) && !((TabulatedSurface)surface).IsOrtogonal());
		}

		/// <summary>
		/// Open interval: 0.5 is accepted, while exactly 0 or 1, at a segment end, is rejected.
		/// </summary>
		static bool Inrange(double cH)
		{
			return cH > 0.0 && cH < 1.0;
		}
		
		/// <summary>
		/// Like ProcTrimCurveNFlat but always holds V at atL / atb, seeds from the previous result
		/// when SkipFindApproximate allows, and has no retry or duplicate removal.
		/// </summary>
		static Point2D[] ProcTrimCurveFlat(Surface surface, ICurve icurve_0, Segment2D segment2D_0, Surface.PolygonPoint a, double atL, double ati, double atC, double atb)
		{
			Point3D[] array = ((Entity)icurve_0).Vertices;
			int num = array.Length;
			List<Point2D> list = new List<Point2D>(num);
			Vector2D vector2D;
			double p;
			double p2;
			double num2 = a.X / atC;
			double num3 = a.Y / atb;
			bool flag = SkipFindApproximate(surface);
			for (int j = 1; j < num - 1; j++)
			{
				if (flag)
				{
					surface.Project(array[j], ati, false, num2, num3, out p, out p2, out vector2D);
				}
				else
				{
					surface.Project(array[j], ati, false, out p, out p2);
				}
				p2 = atL / atb;
				num2 = p;
				num3 = p2;
				
				Point2D point2D = new Point2D(p * atC, p2 * atb);
				if (Inrange(segment2D_0.Project(point2D)))
				{
					list.Add(point2D);
				}
			}
			return list.ToArray();
		}
		
		/// <summary>
		/// Counterpart of ProcTrimCurveFlat that holds U at atL / atC.
		/// </summary>
		static Point2D[] ProcTrimCurveFlatV(Surface surface, ICurve icurve_0, Segment2D segment2D_0, Surface.PolygonPoint a, double atL, double ati, double atC, double atb)
		{
			Point3D[] array = ((Entity)icurve_0).Vertices;
			int num = array.Length;
			List<Point2D> list = new List<Point2D>(num);
			Vector2D vector2D;
			double p;
			double p2;
			double num2 = a.X / atC;
			double num3 = a.Y / atb;
			bool flag = SkipFindApproximate(surface);
			for (int j = 1; j < num - 1; j++)
			{
				if (flag)
				{
					surface.Project(array[j], ati, false, num2, num3, out p, out p2, out vector2D);
				}
				else
				{
					surface.Project(array[j], ati, false, out p, out p2);
				}
				p = atL / atC;
				num2 = p;
				num3 = p2;
				
				Point2D point2D = new Point2D(p * atC, p2 * atb);
				if (Inrange(segment2D_0.Project(point2D)))
				{
					list.Add(point2D);
				}
			}
			return list.ToArray();
		}
		
		// takes in a polygon point and gives out the trim curve it comes from
		static TrimCurve PDScurveFromPolygonIndex(ICurve[] icurve_0, Surface.PolygonPoint polygonPoint_0)
		{
			// Returns the first individual curve with a non-negative Index equal to the point's
			// TrimCurveIndex, or null when none matches; each individual curve is cast to
			// TrimCurve.
			foreach (ICurve iCurve in icurve_0)
			{
				foreach (ICurve iCurve2 in iCurve.GetIndividualCurves())
				{
					TrimCurve trimCurve = (TrimCurve)iCurve2;
					int index = trimCurve.Index;
					if (index > -1 && index == polygonPoint_0.TrimCurveIndex)
					{
						return trimCurve;
					}
				}
			}
			return null;
		}

		/// <summary>
		/// Appends a PointNormalUv at Pw[i, j].Euclid with the given (u, v) and returns its index,
		/// the count before the append; no normal is set here, so IsPatchFlat computes one when it
		/// needs it.
		/// </summary>
		int NewVertex(Surface surface, int i, int j, double u, double v, IList<Point3D> vertices)
		{
			int index = vertices.Count;

			Point3D point = surface.Pw[i, j].Euclid;
			PointNormalUv vertex = new PointNormalUv(point.X, point.Y, point.Z, u, v);

			vertices.Add(vertex);

			return index;
		}
	}
}
