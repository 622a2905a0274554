using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

namespace PelnolorLib.Mapping
{
	/// <summary>Something drawn over the tiles; Map draws its visible layers in the order they were added.</summary>
	public class Layer
	{
		protected readonly Map map;
		private bool visible = true;

		public Layer(Map map) { this.map = map; }

		public bool Visible
		{
			get { return visible; }
			set { visible = value; OnVisibleChanged(); if (map != null) map.Invalidate(); }
		}

		protected virtual void OnVisibleChanged() { }
		internal virtual void Draw(Graphics g) { }
	}

	/// <summary>Point markers with integer IDs, one of them selectable.</summary>
	public class MarkerLayer : Layer
	{
		public ArrayList shapeList = new ArrayList();
		protected GeoPoint selected;
		const int HitRadius = 10;

		public MarkerLayer(Map map) : base(map) { }

		public Color PointColor { get; set; } = Color.Red;

		public void addGeoPoint(GeoPoint point) { shapeList.Add(point); map.Invalidate(); }
		public void removeGeoPoint(GeoPoint point) { shapeList.Remove(point); if (selected == point) selected = null; map.Invalidate(); }
		public void Clear() { shapeList.Clear(); selected = null; map.Invalidate(); }
		public void Select(GeoPoint point) { selected = point; map.Invalidate(); }

		public GeoPoint GetGeoPoint(int id)
		{
			foreach (GeoPoint p in shapeList)
				if (p.getID() == id) return p;
			return null;
		}

		/// <summary>The marker nearest the screen pixel within the hit radius, or null.</summary>
		public GeoPoint GetPoint(int x, int y)
		{
			GeoPoint best = null;
			double bestD = HitRadius * HitRadius + 1;
			if (!Visible) return null;
			foreach (GeoPoint p in shapeList)
			{
				Point s = map.ToScreen(p);
				double d = (s.X - x) * (s.X - x) + (s.Y - y) * (s.Y - y);
				if (d < bestD) { bestD = d; best = p; }
			}
			return best;
		}

		internal override void Draw(Graphics g)
		{
			using (Brush b = new SolidBrush(PointColor))
				foreach (GeoPoint p in shapeList)
				{
					Point s = map.ToScreen(p);
					int r = p == selected ? 8 : 5;
					g.FillEllipse(b, s.X - r, s.Y - r, 2 * r, 2 * r);
					g.DrawEllipse(p == selected ? Pens.White : Pens.Black, s.X - r, s.Y - r, 2 * r, 2 * r);
				}
		}
	}

	/// <summary>A route: one marker per direction, joined by a line.</summary>
	public class DirectionLayer : MarkerLayer
	{
		private PelnolorLib.Directions.Route route;

		public DirectionLayer(Map map) : base(map) { PointColor = Color.LimeGreen; }

		/// <summary>While the map is dragged only the markers are drawn.</summary>
		public bool Moving { get; set; }

		public int SelectedIndex { get { return shapeList.IndexOf(selected); } }

		public void SetRoute(PelnolorLib.Directions.Route route)
		{
			this.route = route;
			Clear();
			int i = 0;
			foreach (PelnolorLib.Directions.Direction d in route.Directions)
				shapeList.Add(new GeoPoint(i++, d.Location.Longitude, d.Location.Latitude));
		}

		public PelnolorLib.Directions.Direction GetDirectionForPoint(GeoPoint point)
		{
			int i = shapeList.IndexOf(point);
			return i < 0 ? null : (PelnolorLib.Directions.Direction)route.Directions[i];
		}

		internal override void Draw(Graphics g)
		{
			if (!Moving && shapeList.Count > 1)
			{
				Point[] line = new Point[shapeList.Count];
				for (int i = 0; i < line.Length; i++) line[i] = map.ToScreen((GeoPoint)shapeList[i]);
				using (Pen p = new Pen(Color.FromArgb(160, Color.Blue), 4))
					g.DrawLines(p, line);
			}
			base.Draw(g);
		}
	}

	/// <summary>Heading arrows at their geographic points.</summary>
	public class ArrowLayer : Layer
	{
		private readonly ArrayList arrows = new ArrayList();

		public ArrowLayer(Map map) : base(map) { }

		public void AddArrow(Arrow arrow) { arrows.Add(arrow); map.Invalidate(); }

		internal override void Draw(Graphics g)
		{
			foreach (Arrow a in arrows)
			{
				Point s = map.ToScreen(a.GeoPoint);
				double t = a.Angle * Math.PI / 180;
				PointF[] shape = { new PointF(0, -14), new PointF(9, 10), new PointF(0, 4), new PointF(-9, 10) };
				for (int i = 0; i < shape.Length; i++)
				{
					float x = shape[i].X, y = shape[i].Y;
					shape[i] = new PointF(s.X + (float)(x * Math.Cos(t) - y * Math.Sin(t)), s.Y + (float)(x * Math.Sin(t) + y * Math.Cos(t)));
				}
				g.FillPolygon(Brushes.Red, shape);
				g.DrawPolygon(Pens.DarkRed, shape);
			}
		}
	}

	/// <summary>Markers at fixed SCREEN pixels (the points are updated in place by the owner).</summary>
	public class ScreenMarkerLayer : Layer
	{
		private readonly ArrayList points = new ArrayList();

		public ScreenMarkerLayer(Map map) : base(map) { }

		public Marker Marker { get; set; } = new Marker();

		public void AddPoint(GeoPoint screenPoint) { points.Add(screenPoint); }

		internal override void Draw(Graphics g)
		{
			foreach (GeoPoint p in points) Marker.Draw(g, (int)p.X, (int)p.Y);
		}
	}

	/// <summary>Shows the given panel (a child control of the form) over the map while visible.</summary>
	public class InfoLayer : Layer
	{
		private readonly Panel panel;

		public InfoLayer(Map map, Panel panel) : base(map) { this.panel = panel; }

		protected override void OnVisibleChanged()
		{
			panel.Visible = Visible;
			if (Visible) panel.BringToFront();
		}
	}

	/// <summary>Outlines the area of the last Map.Search.</summary>
	public class SearchPolyLayer : Layer
	{
		public SearchPolyLayer(Map map) : base(map) { }

		internal override void Draw(Graphics g)
		{
			GeoPolygon area = map.lastSearchArea;
			if (area == null || area.points.Count < 3) return;
			Point[] pts = new Point[area.points.Count];
			for (int i = 0; i < pts.Length; i++) pts[i] = map.ToScreen((GeoPoint)area.points[i]);
			g.DrawPolygon(Pens.Magenta, pts);
		}
	}
}
