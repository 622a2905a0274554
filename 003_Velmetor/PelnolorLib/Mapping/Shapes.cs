using System;
using System.Collections;
using System.Drawing;

namespace PelnolorLib.Mapping
{
	/// <summary>Raised when the map's viewport (centre, zoom or size) has changed.</summary>
	public delegate void MapMoved();

	public enum CompassDirection { North, East, South, West }

	/// <summary>Tile style: index 0, 1, 2 of the MapStyle setting.</summary>
	public enum MapStyle { Road, Satellite, Hybrid }

	/// <summary>Anything on a layer that carries a marker ID.</summary>
	public abstract class GeoShape
	{
		private int id;

		public int getID() { return id; }
		public void setID(int id) { this.id = id; }
	}

	/// <summary>A point: X = longitude, Y = latitude (or screen pixels on a ScreenMarkerLayer).</summary>
	public class GeoPoint : GeoShape
	{
		public GeoPoint(double x, double y) { X = x; Y = y; }
		public GeoPoint(int id, double x, double y) : this(x, y) { setID(id); }

		public double X { get; set; }
		public double Y { get; set; }
		public double Latitude { get { return Y; } }
		public double Longitude { get { return X; } }
	}

	/// <summary>A closed area in longitude/latitude.</summary>
	public class GeoPolygon
	{
		internal readonly ArrayList points = new ArrayList();

		public void addPoint(double longitude, double latitude)
		{
			points.Add(new GeoPoint(longitude, latitude));
		}

		/// <summary>Even-odd ray test.</summary>
		internal bool Contains(GeoPoint p)
		{
			bool inside = false;
			for (int i = 0, j = points.Count - 1; i < points.Count; j = i++)
			{
				GeoPoint a = (GeoPoint)points[i], b = (GeoPoint)points[j];
				if ((a.Y > p.Y) != (b.Y > p.Y) && p.X < (b.X - a.X) * (p.Y - a.Y) / (b.Y - a.Y) + a.X)
					inside = !inside;
			}
			return inside;
		}
	}

	/// <summary>A named place pinned to the map (the map keeps it; nothing reads or draws it).</summary>
	public class PushPin
	{
		public PushPin(string title, string description, string url, double latitude, double longitude)
		{
		}
	}

	/// <summary>The own-position arrow; GeoPoint is moved in place, Angle is the heading in degrees.</summary>
	public class Arrow
	{
		private readonly GeoPoint geoPoint = new GeoPoint(0, 0);

		public GeoPoint GeoPoint { get { return geoPoint; } }
		public int Angle { get; set; }
	}

	/// <summary>How a screen point is drawn.</summary>
	public class Marker
	{
		public Color Color { get; set; } = Color.Black;

		internal virtual void Draw(Graphics g, int x, int y)
		{
			using (Brush b = new SolidBrush(Color))
				g.FillEllipse(b, x - 3, y - 3, 7, 7);
		}
	}

	/// <summary>A target: a ring with cross hairs.</summary>
	public class TargetMarker : Marker
	{
		internal override void Draw(Graphics g, int x, int y)
		{
			using (Pen p = new Pen(Color, 2))
			{
				g.DrawEllipse(p, x - 8, y - 8, 16, 16);
				g.DrawLine(p, x - 14, y, x - 4, y); g.DrawLine(p, x + 4, y, x + 14, y);
				g.DrawLine(p, x, y - 14, x, y - 4); g.DrawLine(p, x, y + 4, x, y + 14);
			}
		}
	}

	/// <summary>A marker found by a tap or a search, with the layer that holds it.</summary>
	public class MapSearchResult
	{
		private readonly Layer layer;
		private readonly GeoPoint point;

		public MapSearchResult(Layer layer, GeoPoint point) { this.layer = layer; this.point = point; }

		public GeoPoint GeoPoint { get { return point; } }
		public Layer Layer { get { return layer; } }
	}
}
