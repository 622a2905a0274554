using System;
using System.IO;
using System.Drawing;

namespace Velmetor
{
    /// <summary>
    /// Summary description for Factory.
    /// </summary>
    public class Factory
    {
        /// <summary>
        /// Private constructor: the class only offers static methods.
        /// </summary>
        private Factory()
        {
        }
        /// <summary>
        /// Tries up to three times. After each failure it forces a full collection and waits for
        /// finalizers before retrying. When all three fail it throws OutOfMemoryException if asked,
        /// otherwise returns null.
        /// </summary>
        public static Bitmap MakeBitmap(Stream s, bool throwOnFail)
        {
            Bitmap b = null;
            long start = s.CanSeek ? s.Position : 0;
            // give 3 passes to comp for the heck of it.
            // hopefully pass 3 (after you've cleared the cache) is never reached
            for (int i = 0; i < 3; i++)
            {
                try
                {
                    // Any exception counts as a failed attempt. A retry reads the image from
                    // where the first attempt began.
                    if (i > 0)
                        s.Position = start;
                    b = new Bitmap(s);
                }
                catch (Exception)
                {
                }

                if (b != null)
                    return b;

                // The pass number is not used; every pass reclaims the same way.
                Reclaim(i);
            }

            if (throwOnFail)
                throw new OutOfMemoryException("Failed to allocate bitmap");
            return null;
        }

        /// <summary>
        /// Same three-attempt rule as the stream overload.
        /// </summary>
        public static Bitmap MakeBitmap(int sizex, int sizey, bool throwOnFail)
        {
            Bitmap b = null;
            // give 3 passes to comp for the heck of it.
            // hopefully pass 3 (after you've cleared the cache) is never reached
            for (int i = 0; i < 3; i++)
            {
                try
                {
                    b = new Bitmap(sizex, sizey);
                }
                catch (Exception)
                {
                }

                if (b != null)
                    return b;

                Reclaim(i);
            }

            if (throwOnFail)
                throw new System.OutOfMemoryException("Failed to allocate bitmap");
            return null;
        }

        private static void Reclaim(int pass)
        {
            System.GC.Collect();
            System.GC.WaitForPendingFinalizers();
        }
    }
}
