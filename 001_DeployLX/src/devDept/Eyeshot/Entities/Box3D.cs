/*
 * Stores two Point3D corners of a box, which the constructor sets and the getter and setter
 * methods then read or replace.
 */
using devDept.Geometry;

namespace devDept.Eyeshot.Entities
{
	internal sealed class Box3D
	{
		private Point3D endPoint;

		private Point3D startPoint;

		/// <summary>
		/// Keeps point1 as start and point2 as end just as given, with no reordering or checks.
		/// </summary>
		public Box3D(Point3D point1, Point3D point2)
		{
			this.SetStartPoint(point1);
			this.SetEndPoint(point2);
		}

		public Point3D StartPoint() { return startPoint; }

		public void SetStartPoint(Point3D value) { startPoint = value; }

		public Point3D EndPoint() { return endPoint; }

		public void SetEndPoint(Point3D value) { endPoint = value; }
	}
}
