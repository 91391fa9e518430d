// Stand-in for the devDept Eyeshot CAD library, which cannot be had here: the viewport control
// of devDept.Eyeshot with its entity list and render parameters, and the render context of
// devDept.Graphics.
// It renders nothing; it holds what is put into it and picks entities from a fixed view.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using devDept.Eyeshot.Entities;
using devDept.Geometry;
using devDept.Graphics;

namespace devDept.Eyeshot
{
    public enum actionType { None }

    public enum sweepMethodType { }

    public class EntityList : IEnumerable<Entity>
    {
        private readonly List<Entity> items = new List<Entity>();

        public int Count => items.Count;

        public Entity this[int index] => items[index];

        public void Add(Entity entity) => items.Add(entity);

        public void Add(Entity entity, int layerIndex)
        {
            entity.LayerIndex = layerIndex;
            items.Add(entity);
        }

        public void AddRange(IEnumerable<Entity> entities, int layerIndex)
        {
            foreach (var e in entities) Add(e, layerIndex);
        }

        public void Clear() => items.Clear();

        /// <summary>Rebuilds the entities' graphics; the stand-in keeps none, so there is nothing to rebuild.</summary>
        public void Regen() { }

        public IEnumerator<Entity> GetEnumerator() => items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>
    /// The 3-D viewport. The stand-in's view is fixed: it looks down the Z axis onto the XY plane,
    /// one drawing unit a pixel, with screen pixel (x, y) over world point (x, -y).
    /// </summary>
    public class ViewportLayout : UserControl
    {
        private const double PickBox = 3;   // how many pixels around the cursor still pick an entity

        public EntityList Entities { get; } = new EntityList();

        public actionType ActionMode { get; set; }

        /// <summary>
        /// The point of the plane under the mouse. False, with point Nothing, when the line of
        /// sight runs parallel to the plane.
        /// </summary>
        public bool ScreenToPlane(Point mousePosition, Plane plane, out Point3D point)
        {
            Point3D o = plane.Origin;
            Vector3D n = plane.AxisZ;
            double x = mousePosition.X, y = -mousePosition.Y;
            point = null;
            if (Math.Abs(n.Z) < 1e-12) return false;
            point = new Point3D(x, y, o.Z - (n.X * (x - o.X) + n.Y * (y - o.Y)) / n.Z);
            return true;
        }

        /// <summary>
        /// The index of the last visible entity whose points, seen from the view, enclose the
        /// cursor within PickBox; -1 when there is none.
        /// </summary>
        public int GetEntityUnderMouseCursor(Point mousePosition)
        {
            double x = mousePosition.X, y = -mousePosition.Y;
            for (int i = Entities.Count - 1; i >= 0; i--)
            {
                if (!Entities[i].Visible) continue;
                var pts = new PointCollector();
                Entities[i].Transformed(pts);
                if (pts.Points.Count == 0) continue;
                if (x >= pts.Points.Min(p => p.X) - PickBox && x <= pts.Points.Max(p => p.X) + PickBox &&
                    y >= pts.Points.Min(p => p.Y) - PickBox && y <= pts.Points.Max(p => p.Y) + PickBox) return i;
            }
            return -1;
        }

        /// <summary>The stand-in holds no labels, so there are none under the cursor.</summary>
        public int[] GetAllLabelsUnderMouseCursor(Point mousePosition) => new int[0];

        /// <summary>Fits the view to the entities; the stand-in's view is fixed, so nothing changes.</summary>
        public void ZoomFit() { }

        /// <summary>Collects the points an entity holds, by mapping it with the identity.</summary>
        private class PointCollector : Transformation
        {
            internal readonly List<Point3D> Points = new List<Point3D>();

            internal override Point3D Apply(Point3D p)
            {
                if (!(p is null)) Points.Add(p);
                return base.Apply(p);
            }
        }
    }
}

namespace devDept.Eyeshot
{
    public class DrawParams
    {
        public RenderContextBase RenderContext { get; } = new RenderContextBase();
    }

    public class RenderParams
    {
        public RenderParams(ViewportLayout viewportLayout, Viewport viewport) { }

        public RenderContextBase RenderContext { get; } = new RenderContextBase();
    }

    /// <summary>One view of a ViewportLayout.</summary>
    public class Viewport { }

    /// <summary>The colour scale of a result plot.</summary>
    public class Legend { }
}

namespace devDept.Graphics
{
    public enum rasterizerStateType { }

    /// <summary>Keeps the rasterizer state and its saved copies; nothing is drawn with it.</summary>
    public class RenderContextBase
    {
        private readonly Stack<rasterizerStateType> saved = new Stack<rasterizerStateType>();
        private rasterizerStateType state;

        public void PushRasterizerState() => saved.Push(state);
        public void SetState(rasterizerStateType newState) => state = newState;
        public void PopRasterizerState() => state = saved.Pop();
    }
}

/// <summary>A request queued for the layout's background work; the stand-in keeps nothing of it.</summary>
public abstract class RequestBase
{
    protected RequestBase(ServiceOptions options, bool queued) { }
}

public class ServiceOptions { }
