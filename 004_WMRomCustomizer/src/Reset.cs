/*
 * Restarts a Windows CE device through native coredll calls, optionally asking for a clean restart
 * first.
 */
using System;
using System.Runtime.InteropServices;

namespace WMRom_Customizer
{
    public class Reset
    {
        [DllImport("Coredll.dll")]
        static extern int KernelIoControl(
            int dwIoControlCode,
             IntPtr lpInBuf,
             int nInBufSize,
             IntPtr lpOutBuf,
             int nOutBufSize,
             ref int lpBytesReturned);

        [DllImport("Coredll.dll")]
        static extern void SetCleanRebootFlag();

        public void ResetDevice(Boolean l_Is_HardReset)
        {
            int IOCTL_HAL_REBOOT = 0x0101003C;
            int ret_bytes_dummy = 0;
            // The clean-reboot flag is set before the reboot request so the restart that follows
            // sees it.
            if (l_Is_HardReset)
            {
                SetCleanRebootFlag();
            }
            // The returned byte count and status are ignored.
            KernelIoControl(IOCTL_HAL_REBOOT, IntPtr.Zero, 0, IntPtr.Zero, 0, ref ret_bytes_dummy);
        }
    }
}
