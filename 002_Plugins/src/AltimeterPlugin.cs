/*
 * Exposes an altitude reading as a plugin. Each Output call builds a new CAltitudeCalculation and
 * returns the V_fAltitude of its GetAltitude result for a device address, COM port, airport code
 * and flag. The four settings live in fields shared by both Output overloads and the settings
 * dialog. The dialog or the dictionary overload fills them, and the parameterless overload then
 * reuses them. Before each call the device address is parsed as hexadecimal and the port as a
 * byte.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PelnolorLib.PluginLib;
using BST_GetAltitudeLib;

namespace Plugins
{
    public class AltimeterPlugin : IPlugin
    {
        /// <summary>
        /// Hex text turned into the device id, e.g. "1A" becomes 26; it stays empty until the
        /// dialog or Output(info) sets it.
        /// </summary>
        private string deviceAddr = "";
        /// <summary>
        /// Decimal text that must fit a byte (0 to 255); "256" overflows when converted.
        /// </summary>
        private string comPort = "";
        private string airportCode = "";
        private bool getPref = false;

        public string GetName()
        {
            return "Bosch Altimeter";
        }

        /// <summary>
        /// The argument is ignored, so input here has no effect on later readings.
        /// </summary>
        public void Input(object loc)
        {
        }

        /// <summary>
        /// Reads only the stored fields, so deviceAddr and comPort must already hold convertible
        /// text, or the conversions below throw.
        /// </summary>
        public object Output()
        {
            CAltitudeCalculation altCal = new CAltitudeCalculation();
            long deviceId = Convert.ToInt64(deviceAddr, 16);
            byte comPortVal = Convert.ToByte(comPort);

            return altCal.GetAltitude(airportCode, deviceId, comPortVal, getPref).V_fAltitude;
        }

        /// <summary>
        /// Expects the keys addr, com, airport and pref, holding string, string, string and bool; a
        /// missing key or another type throws. The values stay in the fields, so later Output()
        /// calls and the dialog reuse them.
        /// </summary>
        public object Output(Dictionary<string, object> info)
        {
            deviceAddr = (string)info["addr"];
            comPort = (string)info["com"];
            long deviceId = Convert.ToInt64(deviceAddr, 16);
            byte comPortVal = Convert.ToByte(comPort);

            airportCode = (string)info["airport"];
            getPref = (bool)info["pref"];

            CAltitudeCalculation altCal = new CAltitudeCalculation();
            return altCal.GetAltitude(airportCode, deviceId, comPortVal, getPref).V_fAltitude;
        }

        public void ShowSettingsDialog()
        {
            // Controls stack down one column in 20-pixel steps, and each one is prefilled from the
            // current field.
            Form form = new Form();

            // Device Address
            Label lblDevAddr = new Label();
            lblDevAddr.Text = "Device Addr";
            lblDevAddr.Size = new System.Drawing.Size(160, 20);
            lblDevAddr.Location = new System.Drawing.Point(0, 0);

            TextBox txtDevAddr = new TextBox();
            txtDevAddr.Text = deviceAddr;
            txtDevAddr.Size = new System.Drawing.Size(160, 20);
            txtDevAddr.Location = new System.Drawing.Point(0, 20);

            form.Controls.Add(lblDevAddr);
            form.Controls.Add(txtDevAddr);

            // COM Port
            Label lblComPort = new Label();
            lblComPort.Text = "Com port";
            lblComPort.Size = new System.Drawing.Size(160, 20);
            lblComPort.Location = new System.Drawing.Point(0, 40);

            TextBox txtCOMPort = new TextBox();
            txtCOMPort.Text = comPort;
            txtCOMPort.Size = new System.Drawing.Size(160, 20);
            txtCOMPort.Location = new System.Drawing.Point(0, 60);

            form.Controls.Add(lblComPort);
            form.Controls.Add(txtCOMPort);

            // Airport Code
            Label lblAirportCode = new Label();
            lblAirportCode.Text = "Airport Code";
            lblAirportCode.Size = new System.Drawing.Size(160, 20);
            lblAirportCode.Location = new System.Drawing.Point(0, 80);

            TextBox txtAirportCode = new TextBox();
            txtAirportCode.Text = airportCode;
            txtAirportCode.Size = new System.Drawing.Size(160, 20);
            txtAirportCode.Location = new System.Drawing.Point(0, 100);

            form.Controls.Add(lblAirportCode);
            form.Controls.Add(txtAirportCode);

            // Get Pref Checkbox
            Label lblGetPref = new Label();
            lblGetPref.Text = "Get Pref";
            lblGetPref.Size = new System.Drawing.Size(160, 20);
            lblGetPref.Location = new System.Drawing.Point(0, 120);

            CheckBox chkGetPref = new CheckBox();
            chkGetPref.Checked = getPref;
            chkGetPref.Location = new System.Drawing.Point(0, 140);

            form.Controls.Add(lblGetPref);
            form.Controls.Add(chkGetPref);

            // Show the dialog
            form.ShowDialog();

            // Update properties after dialog is closed
            deviceAddr = txtDevAddr.Text;
            // Values are copied back whichever way the form was closed. Text is not converted
            // here, so a bad address or port surfaces only at the next Output().
            comPort = txtCOMPort.Text;
            airportCode = txtAirportCode.Text;
            getPref = chkGetPref.Checked;

            // ShowDialog does not dispose a form when it closes, so the form is disposed here
            // after its controls have been read.
            form.Dispose();
        }
    }
}
