/*
 * Shows one level of a Node tree. Root is kept until the next Initialize, and painting and input
 * do nothing while it is null. Keyboard moves and taps both go through MoveTo, the only place
 * SelectionChanged is raised. OnPaint scrolls top so the highlighted row fits above the status
 * footer, then draws the title, the rows and the footer. Rows are measured with word wrap each
 * time, and OnMouseDown walks the same heights to find the tapped row.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace PelnolorLib.UI
{
	/// <summary>
	/// Scrolling list over a Node: the node's text as a title bar, its children as rows (word-wrapped),
	/// Status at the foot. Up/Down or a tap move the highlight and raise SelectionChanged; with Wrap
	/// the highlight runs round from the last row to the first and back.
	/// </summary>
	public class Browse : Control
	{
		public delegate void BrowseEventHandler(Node node);
		public event BrowseEventHandler SelectionChanged;

		private Node root;
		/// <summary>
		/// Index into root.children of the highlighted row, or -1 when there is none.
		/// </summary>
		private int selected = -1;
		/// <summary>
		/// Index of the first child drawn below the title; only OnPaint scrolls it and Initialize
		/// resets it.
		/// </summary>
		private int top;
		private bool wrap;
		private string status = "";

		public Browse()
		{
			BackColor = Color.White;
			SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.Selectable, true);
		}

		public bool Wrap
		{
			get { return wrap; }
			set { wrap = value; }
		}

		public string Status
		{
			get { return status; }
			set { status = value; Invalidate(); }
		}

		public void Initialize(Node root)
		{
			this.root = root;
			selected = root.children.Count > 0 ? 0 : -1;
			top = 0;
			Invalidate();
		}

		/// <summary>Highlights the child at index (no event: only the user's moves are reported).</summary>
		public void SetSelectedIndex(int index)
		{
			if (root != null && index >= 0 && index < root.children.Count)
			{
				selected = index;
				Invalidate();
			}
		}

		private void MoveTo(int index)
		{
			int count = root == null ? 0 : root.children.Count;
			if (count == 0)
				return;
			if (index < 0 || index >= count)
			{
				if (!wrap)
					return;
				// Wrap folds an index one step past either end back into range: with 5 rows, -1
				// becomes 4 and 5 becomes 0.
				index = (index + count) % count;
			}
			selected = index;
			Invalidate();
			if (SelectionChanged != null)
				SelectionChanged((Node)root.children[index]);
		}

		private int RowHeight(Graphics g, Node node)
		{
			// Height of the wrapped text within the 3-pixel side margins, plus 6 pixels of
			// padding.
			return (int)g.MeasureString(node.Text, Font, Width - 6).Height + 6;
		}

		private int TitleHeight
		{
			get { return Font.Height + 6; }
		}

		protected override bool IsInputKey(Keys keyData)
		{
			// Up and Down are otherwise taken for focus navigation and never reach OnKeyDown.
			return keyData == Keys.Up || keyData == Keys.Down || base.IsInputKey(keyData);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			if (e.KeyCode == Keys.Up)
				MoveTo(selected - 1);
			else if (e.KeyCode == Keys.Down)
				MoveTo(selected + 1);
			base.OnKeyDown(e);
		}

		protected override void OnMouseDown(MouseEventArgs e)
		{
			Focus();
			if (root != null)
				using (Graphics g = CreateGraphics())
				{
					// Rows start below the title bar, so a tap on the title or below the last row
					// selects nothing.
					int y = TitleHeight;
					for (int i = top; i < root.children.Count; i++)
					{
						int h = RowHeight(g, (Node)root.children[i]);
						if (e.Y >= y && e.Y < y + h)
						{
							MoveTo(i);
							break;
						}
						y += h;
					}
				}
			base.OnMouseDown(e);
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			Graphics g = e.Graphics;
			g.Clear(BackColor);
			if (root == null)
				return;
			using (Brush title = new SolidBrush(SystemColors.ActiveCaption), text = new SolidBrush(ForeColor), light = new SolidBrush(SystemColors.HighlightText))
			{
				int footer = status.Length > 0 ? Font.Height + 4 : 0;
				// Scroll so the highlighted row is fully shown.
				if (selected >= 0 && selected < top)
					top = selected;
				// With a 19-pixel title, 30-pixel rows, height 120 and no footer, selecting row 4
				// from top 0 needs 169 pixels, so top steps to 2 (109 pixels). The loop never
				// moves top past selected.
				while (selected > top)
				{
					int bottom = TitleHeight;
					for (int i = top; i <= selected; i++)
						bottom += RowHeight(g, (Node)root.children[i]);
					if (bottom <= Height - footer)
						break;
					top++;
				}
				g.FillRectangle(title, 0, 0, Width, TitleHeight);
				g.DrawString(root.Text, Font, light, 3, 3);
				int y = TitleHeight;
				for (int i = top; i < root.children.Count && y < Height - footer; i++)
				{
					Node node = (Node)root.children[i];
					int h = RowHeight(g, node);
					if (i == selected)
						g.FillRectangle(SystemBrushes.Highlight, 0, y, Width, h);
					g.DrawString(node.Text, Font, i == selected ? light : text, new RectangleF(3, y + 3, Width - 6, h - 3));
					g.DrawLine(SystemPens.ControlLight, 0, y + h - 1, Width, y + h - 1);
					y += h;
				}
				if (footer > 0)
					g.DrawString(status, Font, text, 3, Height - footer + 2);
			}
		}
	}
}
