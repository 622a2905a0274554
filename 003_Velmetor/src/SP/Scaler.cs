namespace Velmetor.SP
{
	/// <summary>
	/// Summary description for Scaler.
	/// </summary>
	public class Scaler
	{
		public Scaler()
		{
		}

      public static void ResizeForVGA(System.Windows.Forms.Control.ControlCollection ctrl)
      {
         // Scales a layout designed for a 176-pixel-wide screen up to 240 pixels; a control at
         // X=88 moves to X=120.
         double resizefactor = 240 / 176.0; //1.3636363636363635 ;

         foreach(System.Windows.Forms.Control o in ctrl)
         {
            //Control

            System.Drawing.Point l = o.Location;
            // Casting to int truncates, so positions and sizes round down and small gaps can
            // shrink by a pixel.
            l.X = (int) (l.X * resizefactor);
            l.Y = (int) (l.Y * resizefactor);

            System.Drawing.Size p = o.Size;
            p.Width = (int) (p.Width * resizefactor);
            p.Height = (int) (p.Height * resizefactor);

            o.Location = l;
            o.Size = p;

            // Child controls keep coordinates relative to their parent, so they are scaled on
            // their own pass.
            if (o.Controls.Count > 0)
            {
               ResizeForVGA(o.Controls);
            }
         }
      }

      public static void resizeQvgaToOldPhone(System.Windows.Forms.Control.ControlCollection ctrl)
      {
         // A factor of 0.6 turns a width of 170 into 102.
         double resizefactor = 0.6; //Panels showing ON screen is not resized :(  using 0.6 instead

         foreach(System.Windows.Forms.Control o in ctrl)
         {
            //Control
            if (o.GetType() != typeof(System.Windows.Forms.Panel))
            {
               resizeQvgaToOldPhone(o.Controls);

               System.Drawing.Point l = o.Location;
               l.X = (int) (l.X * resizefactor);
               l.Y = (int) (l.Y * resizefactor);

               System.Drawing.Size p = o.Size;
               p.Width = (int) (p.Width * resizefactor);
               p.Height = (int) (p.Height * resizefactor);

               o.Location = l;
               o.Size = p;
            }
         }
      }
   }
}
