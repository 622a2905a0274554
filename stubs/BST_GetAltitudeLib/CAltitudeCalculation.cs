// STAND-IN: for BST_GetAltitudeLib, the driver of the Bosch barometric altimeter on a serial port,
// which can't be had here. The stand-in sensor reports what the tester writes in the device file
// $STUB_DEVICE_DIR/altimeter.txt (default /tmp/stubs-device/altimeter.txt), one "key value" per line:
//   pressure 1000.0     the pressure the sensor reads, in hPa (no such line or no file: no device answers)
//   KSEA 1020.5         the reference pressure (QNH, hPa) of an airport code
// Every call is recorded in $STUB_LOG_DIR/altimeter.log (default /tmp/stubs-log).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;

namespace BST_GetAltitudeLib
{
    public class CAltitudeResult
    {
        /// <summary>Altitude in metres.</summary>
        public float V_fAltitude;
    }

    public class CAltitudeCalculation
    {
        const double StandardPressure = 1013.25;

        /// <summary>
        /// Reads the pressure from the sensor at deviceId on COM port comPort and turns it into an
        /// altitude with the standard barometric formula. With getPref the reference pressure is the
        /// one the device file gives for the airport code (standard pressure for an unknown code);
        /// without it, standard pressure (pressure altitude).
        /// </summary>
        public CAltitudeResult GetAltitude(string airport, long deviceId, byte comPort, bool getPref)
        {
            string dir = Environment.GetEnvironmentVariable("STUB_DEVICE_DIR");
            string file = Path.Combine(string.IsNullOrEmpty(dir) ? "/tmp/stubs-device" : dir, "altimeter.txt");
            Dictionary<string, double> values = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
            if (File.Exists(file))
            {
                foreach (string line in File.ReadAllLines(file))
                {
                    string[] parts = line.Split(new char[] { ' ', '\t', '=' }, StringSplitOptions.RemoveEmptyEntries);
                    double value;
                    if (parts.Length == 2 && !parts[0].StartsWith("#")
                        && double.TryParse(parts[1], NumberStyles.Float, CultureInfo.InvariantCulture, out value))
                        values[parts[0]] = value;
                }
            }
            Log(string.Format(CultureInfo.InvariantCulture, "GetAltitude airport={0} device={1:X} com={2} pref={3}",
                airport, deviceId, comPort, getPref));

            double pressure;
            if (!values.TryGetValue("pressure", out pressure))
                throw new IOException(string.Format("No altimeter answers at address {0:X} on COM{1}", deviceId, comPort));
            double reference;
            if (!getPref || airport == null || !values.TryGetValue(airport, out reference))
                reference = StandardPressure;

            CAltitudeResult result = new CAltitudeResult();
            result.V_fAltitude = (float)(44330.77 * (1 - Math.Pow(pressure / reference, 0.190263)));
            Log(string.Format(CultureInfo.InvariantCulture, "  pressure={0} reference={1} altitude={2}",
                pressure, reference, result.V_fAltitude));
            return result;
        }

        private static void Log(string line)
        {
            string dir = Environment.GetEnvironmentVariable("STUB_LOG_DIR");
            if (string.IsNullOrEmpty(dir))
                dir = "/tmp/stubs-log";
            Directory.CreateDirectory(dir);
            File.AppendAllText(Path.Combine(dir, "altimeter.log"), line + Environment.NewLine);
        }
    }
}
