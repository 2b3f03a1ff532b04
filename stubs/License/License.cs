// Stand-in for the licence component ABTools.License (License.dll), which can't be had here.
// Written from the example programs' calls alone. It knows no valid licence key: the mode is
// trial for 30 days after the installation time that its first init records, then expired.
using System;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

namespace ABTools.License
{
    public enum LicenseError
    {
        LICENSE_ERROR_SUCCESS = 0,
        LICENSE_ERROR_INVALID_TIME = 1,
        LICENSE_ERROR_TIME_MANIPULATED = 2
    }

    public enum LicenseMode
    {
        LICENSE_MODE_COMMERCIAL,
        LICENSE_MODE_TRIAL,
        LICENSE_MODE_EXPIRED,
        chr_FullVersion = LICENSE_MODE_COMMERCIAL,
        chr_TestVersion = LICENSE_MODE_TRIAL,
        chr_TestVersionExpired = LICENSE_MODE_EXPIRED
    }

    public class License
    {
        public struct structCustomerData
        {
            public string strLicenseKey;
            public string strLicenseeName;
        }

        public struct structAddressData
        {
            public string strAddressLine1;
            public string strAddressLine2;
            public string strAddressLine3;
            public string strAddressLine4;
            public string strFaxNumber;
        }

        private const int TRIAL_DAYS = 30;
        private const string TIME_FORMAT = "s";

        private string strLicenseKey;
        private string strLanguage;
        private DateTime dtInstallationTime;

        public LicenseError init(string strProductKey, string strLicenseKey, bool blnFirstStart, string strLanguage)
        {
            // The installation time is recorded once in the component's own folder, so a deleted
            // persistence file doesn't restart the trial.
            string strFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "SolidLicense");
            string strRecord = Path.Combine(strFolder, "Installation.dat");
            Directory.CreateDirectory(strFolder);
            if (!File.Exists(strRecord)) File.WriteAllText(strRecord, getSystemTime());

            this.strLicenseKey = strLicenseKey;
            this.strLanguage = strLanguage;
            if (!parseTime(File.ReadAllText(strRecord), out dtInstallationTime)) return LicenseError.LICENSE_ERROR_INVALID_TIME;
            return LicenseError.LICENSE_ERROR_SUCCESS;
        }

        public string getInstallationTime()
        {
            return dtInstallationTime.ToString(TIME_FORMAT);
        }

        public string getSystemTime()
        {
            return DateTime.Now.ToString(TIME_FORMAT);
        }

        public LicenseError setSystemTime(string strSystemTime)
        {
            DateTime dtSystemTime;
            if (!parseTime(strSystemTime, out dtSystemTime)) return LicenseError.LICENSE_ERROR_INVALID_TIME;
            // A stored time after the current one means that the clock was turned back.
            return (dtSystemTime > DateTime.Now) ? LicenseError.LICENSE_ERROR_TIME_MANIPULATED : LicenseError.LICENSE_ERROR_SUCCESS;
        }

        public LicenseError setInstallationTime(string strInstallationTime)
        {
            DateTime dtStoredTime;
            if (!parseTime(strInstallationTime, out dtStoredTime)) return LicenseError.LICENSE_ERROR_INVALID_TIME;
            return (dtStoredTime != dtInstallationTime) ? LicenseError.LICENSE_ERROR_TIME_MANIPULATED : LicenseError.LICENSE_ERROR_SUCCESS;
        }

        public LicenseMode getLicenseMode()
        {
            // No key is valid, so the mode is never commercial.
            return ((DateTime.Now - dtInstallationTime).TotalDays > TRIAL_DAYS) ? LicenseMode.LICENSE_MODE_EXPIRED : LicenseMode.LICENSE_MODE_TRIAL;
        }

        public int getNumberOfDaysToExpiration()
        {
            return Math.Max(0, TRIAL_DAYS - (int)(DateTime.Now - dtInstallationTime).TotalDays);
        }

        public void release()
        {
            // The stand-in holds no files or handles between calls.
        }

        public string getLicenseDLLPath()
        {
            return typeof(License).Assembly.Location;
        }

        public structCustomerData showFullVersionDialog(string strInfoRtfPath, string strOrderFormRtfPath, structAddressData objAddress, string strOrderUrl, string strProgramName)
        {
            structCustomerData objResult = new structCustomerData();
            objResult.strLicenseKey = string.Empty;

            Form frmDialog = createDialog(strProgramName, 480, 352);
            RichTextBox rtbText = new RichTextBox();
            rtbText.Name = "rtbText";
            rtbText.ReadOnly = true;
            rtbText.SetBounds(8, 8, 464, 272);
            rtbText.LoadFile(strInfoRtfPath);
            frmDialog.Controls.Add(rtbText);

            TextBox txtOrderUrl = new TextBox();
            txtOrderUrl.Name = "txtOrderUrl";
            txtOrderUrl.ReadOnly = true;
            txtOrderUrl.SetBounds(8, 288, 464, 20);
            txtOrderUrl.Text = strOrderUrl.Replace("%LanguageID%", strLanguage).Replace("%ProgramID%", strProgramName).Replace("%LicenseID%", strLicenseKey).Replace("%HostID%", Environment.MachineName);
            frmDialog.Controls.Add(txtOrderUrl);

            addButton(frmDialog, "Order form", 8, 320).Click += delegate
            {
                rtbText.LoadFile(strOrderFormRtfPath);
                rtbText.AppendText(string.Join(Environment.NewLine, "", objAddress.strAddressLine1, objAddress.strAddressLine2, objAddress.strAddressLine3, objAddress.strAddressLine4, "Fax: " + objAddress.strFaxNumber));
            };
            addButton(frmDialog, "Register", 288, 320).Click += delegate
            {
                objResult = showRegistrationDialog(objResult);
                frmDialog.Close();
            };
            frmDialog.CancelButton = addButton(frmDialog, "Close", 384, 320);

            frmDialog.ShowDialog();
            frmDialog.Dispose();
            return objResult;
        }

        public structCustomerData showRegistrationDialog(structCustomerData objCustomerData)
        {
            Form frmDialog = createDialog("Registration", 360, 104);
            TextBox txtLicenseeName = addTextBox(frmDialog, "txtLicenseeName", "Licensee name", objCustomerData.strLicenseeName, 8);
            TextBox txtLicenseKey = addTextBox(frmDialog, "txtLicenseKey", "License key", objCustomerData.strLicenseKey, 40);
            frmDialog.AcceptButton = addButton(frmDialog, "OK", 168, 72);
            frmDialog.AcceptButton.DialogResult = DialogResult.OK;
            frmDialog.CancelButton = addButton(frmDialog, "Cancel", 264, 72);

            if (frmDialog.ShowDialog() == DialogResult.OK)
            {
                objCustomerData.strLicenseeName = txtLicenseeName.Text;
                objCustomerData.strLicenseKey = txtLicenseKey.Text;
            }
            else
            {
                objCustomerData.strLicenseKey = string.Empty;
            }
            frmDialog.Dispose();
            return objCustomerData;
        }

        private static bool parseTime(string strTime, out DateTime dtTime)
        {
            return DateTime.TryParseExact(strTime, TIME_FORMAT, CultureInfo.InvariantCulture, DateTimeStyles.None, out dtTime);
        }

        private static Form createDialog(string strTitle, int intWidth, int intHeight)
        {
            Form frmDialog = new Form();
            frmDialog.Text = strTitle;
            frmDialog.ClientSize = new System.Drawing.Size(intWidth, intHeight);
            frmDialog.FormBorderStyle = FormBorderStyle.FixedDialog;
            frmDialog.StartPosition = FormStartPosition.CenterScreen;
            frmDialog.MaximizeBox = false;
            frmDialog.MinimizeBox = false;
            return frmDialog;
        }

        private static Button addButton(Form frmDialog, string strText, int intLeft, int intTop)
        {
            Button cmdButton = new Button();
            cmdButton.Text = strText;
            cmdButton.SetBounds(intLeft, intTop, 88, 23);
            frmDialog.Controls.Add(cmdButton);
            return cmdButton;
        }

        private static TextBox addTextBox(Form frmDialog, string strName, string strLabel, string strText, int intTop)
        {
            Label lblLabel = new Label();
            lblLabel.Text = strLabel;
            lblLabel.SetBounds(8, intTop + 3, 96, 20);
            TextBox txtText = new TextBox();
            txtText.Name = strName;
            txtText.Text = strText;
            txtText.SetBounds(104, intTop, 248, 20);
            frmDialog.Controls.Add(lblLabel);
            frmDialog.Controls.Add(txtText);
            return txtText;
        }
    }
}
