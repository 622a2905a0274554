/*
 * Rescales Windows Forms control trees in place by multiplying each control's location and size by
 * a fixed factor, walking nested control collections recursively; one method enlarges everything,
 * the other shrinks everything except controls whose exact type is Panel.
 */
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

      /// <summary>
      /// Each parent is scaled before its children, and because child locations are relative to
      /// their parent, each level is multiplied once. The int casts truncate: X = 88 becomes 120
      /// exactly, while X = 50 becomes 68 (from 68.18).
      /// </summary>
      public static void ResizeForVGA(System.Windows.Forms.Control.ControlCollection controls)
      {
         double resizefactor = 240 / 176.0; //1.3636363636363635 ;

         foreach(System.Windows.Forms.Control control in controls)
         {
            //Control

            System.Drawing.Point location = control.Location;
            location.X = (int) (location.X * resizefactor);
            location.Y = (int) (location.Y * resizefactor);

            System.Drawing.Size size = control.Size;
            size.Width = (int) (size.Width * resizefactor);
            size.Height = (int) (size.Height * resizefactor);

            control.Location = location;
            control.Size = size;

            if (control.Controls.Count > 0)
            {
               ResizeForVGA(control.Controls);
            }
         }
      }

      public static void resizeQvgaToOldPhone(System.Windows.Forms.Control.ControlCollection controls)
      {
         double resizefactor = 0.6; //Panels showing ON screen is not resized :(  using 0.6 instead

         foreach(System.Windows.Forms.Control control in controls)
         {
            //Control
            if (control.GetType() != typeof(System.Windows.Forms.Panel))
            {
               // Children are shrunk before the control itself. A control whose exact type is
               // Panel is skipped together with all its children; a subclass of Panel fails the
               // type equality test and is still scaled. Example: width 240 becomes 144, width 175
               // becomes 105.
               resizeQvgaToOldPhone(control.Controls);

               System.Drawing.Point location = control.Location;
               location.X = (int) (location.X * resizefactor);
               location.Y = (int) (location.Y * resizefactor);

               System.Drawing.Size size = control.Size;
               size.Width = (int) (size.Width * resizefactor);
               size.Height = (int) (size.Height * resizefactor);

               control.Location = location;
               control.Size = size;
            }
         }
      }
   }
}
