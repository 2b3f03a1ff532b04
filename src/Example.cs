/*
 * Shows a form that starts a license library with a product key and a stored license key, reports
 * whether the library's file matches an expected MD5 hash, and then shows either a full version
 * dialog or the license state. Customer data and two times are kept in one object, read from an
 * XML file in the user's application data folder at load and written back when the form closes. On
 * the first start, when that file does not exist, a demo license key is used instead. If
 * initialization then succeeds, the system and installation times are taken from the library. On
 * closing, those times are handed back to the library for a check before the library is released
 * and the file is saved.
 */
using System;
using System.Text;
using System.Windows.Forms;
using ABTools.License;
using System.Security.Cryptography;
using System.IO;
using System.Xml.Serialization;

namespace ExampleForUsingLicenseDLL
{
    public partial class Example : Form
    {
        /// <summary>
        /// Every library call in this form goes through this one instance: init in the load handler
        /// has to come before the mode, time and dialog calls, and release is its last use.
        /// </summary>
        private License objLicense = new License();

        /// <summary>
        /// loadPersistenceData replaces this object as a whole, so other code must read it through
        /// the field rather than keep a reference taken before load.
        /// </summary>
        private Persistence objPersistence = new Persistence();

        private const string DEMO_CLIENT_PRODUKT_KEY = "D09IR4LK09IV4OR09IU4OO093P4O509C3J4KNM8R7GB3YK1XQTP";

        private const string DEMO_LICENSE_KEY = "TCZ-UD9KSCSLNQCQCXLN9KK3XLNW599H--L5SOIW";

        public Example()
        {
            InitializeComponent();
        }

        private void frmExample_Load(object sender, EventArgs e)
        {
            // Whether this file exists is all that decides a first start; its content is not
            // checked here.
            strPathToPersistenceFile = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + @"\SolidLicense\LicenseExamplePersistence.xml";
            blnFirstStart = !File.Exists(strPathToPersistenceFile);

            // This example of a persistence file contains a demo license key
            if (blnFirstStart)
            {
                License.structCustomerData objDemoCustomerData = new License.structCustomerData();
                objDemoCustomerData.strLicenseKey = DEMO_LICENSE_KEY;
                objPersistence.CustomerData = objDemoCustomerData;
            }
            else
            {
                loadPersistenceData();
            }

            // The hash result only sets the text; init runs either way, and later messages are
            // appended after this one.
            if (checkLicenseHash())
            {
                txtInfo.Text = "License.dll is valid.";
            }
            else
            {
                txtInfo.Text = @"License.dll is invalid.";
            }

            // On a first start this passes the demo key set just above; otherwise it passes the
            // key read from the file.
            LicenseError objError = objLicense.init(DEMO_CLIENT_PRODUKT_KEY, objPersistence.CustomerData.strLicenseKey, blnFirstStart, "en");
            if ((objError != LicenseError.LICENSE_ERROR_SUCCESS))
            {
                // Show error
                txtInfo.Text += "\r\nAn error (" + objError.ToString() + ") occured while initializing the License.dll.";
            }
            else if (blnFirstStart)
            {
                // Get installation and current system times
                objPersistence.SystemTime = objLicense.getSystemTime();
                // These times are recorded only on a successful first start; on later starts they
                // come from the file, and the close handler hands them back to the library.
                objPersistence.InstallationTime = objLicense.getInstallationTime();
            }

            // Display security dialog
            if (objLicense.getLicenseMode() != LicenseMode.LICENSE_MODE_COMMERCIAL)
            {
                // Every mode other than commercial, expired included, opens the dialog, and the
                // dialog method itself ends by displaying the license information.
                showFullVersionDialog();
            }
            else
            {
                displayLicenseInformation();
            }
        }

        private void cmdShowFullVersionDialog_Click(object sender, EventArgs e)
        {
            showFullVersionDialog();
        }

        private void showFullVersionDialog()
        {
            License.structAddressData objDemoAddress;
            objDemoAddress.strAddressLine1 = "Your mailing address";
            objDemoAddress.strAddressLine2 = "Your mailing address";
            objDemoAddress.strAddressLine3 = "Your mailing address";
            objDemoAddress.strAddressLine4 = "Your mailing address";
            objDemoAddress.strFaxNumber = "Your fax number";

            License.structCustomerData objCustomerData = objLicense.showFullVersionDialog(getRTFPath() + @"\FullVersionInfo.rtf", getRTFPath() + @"\OrderForm.rtf", objDemoAddress, @"http://www.order-portal.example/English/order/order.htm?LanguageID=%LanguageID%&ProgramID=%ProgramID%&LicenseID=%LicenseID%&HostID=%HostID%", "TestApplication");
            // An empty key in the returned data leaves the stored customer data unchanged, so a
            // previously kept license is not overwritten.
            if (objCustomerData.strLicenseKey != string.Empty) objPersistence.CustomerData = objCustomerData;

            displayLicenseInformation();
        }

        private void cmdShowRegistrationDialog_Click(object sender, EventArgs e)
        {
            // The current customer data is passed in as the dialog's starting point, and the same
            // empty-key rule as in showFullVersionDialog decides whether the result is kept.
            License.structCustomerData objCustomerData = objLicense.showRegistrationDialog(objPersistence.CustomerData);
            if (objCustomerData.strLicenseKey != string.Empty) objPersistence.CustomerData = objCustomerData;

            displayLicenseInformation();
        }

        private void frmExample_FormClosed(object sender, FormClosedEventArgs e)
        {
            // Check system time
            LicenseError objBeginSystemTime = objLicense.setSystemTime(objPersistence.SystemTime);
            LicenseError objBeginInstallation = objLicense.setInstallationTime(objPersistence.InstallationTime);

            // Both calls have already run before this test, and a failure from either one shows
            // the warning; closing, release and saving go on in every case.
            if ((objBeginSystemTime != LicenseError.LICENSE_ERROR_SUCCESS) | (objBeginInstallation != LicenseError.LICENSE_ERROR_SUCCESS))
            {
                MessageBox.Show("System time was manipulated!", "Time error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }

            // Release License.dll
            objLicense.release();

            // Save persistence file
            savePersistenceData();
        }

        /// <summary>
        /// Compares the uppercase hex text from getMD5HashOfFile with a fixed uppercase value, so a
        /// change to any byte of the file at the path the library reports gives false.
        /// </summary>
        private bool checkLicenseHash()
        {
            // Look for DLL modification
            return (getMD5HashOfFile(objLicense.getLicenseDLLPath()) == "E5CB51863E2C1626CBEEC3D5311BDDA9");
        }

        private void displayLicenseInformation()
        {
            switch (objLicense.getLicenseMode())
            {
                case LicenseMode.LICENSE_MODE_COMMERCIAL:
                    // Text is appended, so each call adds lines below earlier ones instead of
                    // replacing them.
                    txtInfo.Text += "\r\nThe user has a registered full version licensed to " + objPersistence.CustomerData.strLicenseeName + ".";

                    break;
                case LicenseMode.LICENSE_MODE_TRIAL:
                    txtInfo.Text += "\r\nThe user has a testing license.";

                    // The day count is read only in trial mode.
                    string strDaysToExpiration = objLicense.getNumberOfDaysToExpiration().ToString();

                    txtInfo.Text += "\r\nThe License expires in " + strDaysToExpiration + " days.";

                    break;
                case LicenseMode.LICENSE_MODE_EXPIRED:
                    txtInfo.Text += "\r\nThe test version has been expired or an error occured.";
                    break;
            }
        }

        private string getMD5HashOfFile(string strFile)
        {
            FileStream objFileStream = new FileStream(strFile, FileMode.Open, FileAccess.Read);
            MD5CryptoServiceProvider objMd5Provider = new MD5CryptoServiceProvider();

            // Hash file stream
            Byte[] arrHash = objMd5Provider.ComputeHash(objFileStream);
            // Returns an empty string only if no hash bytes come back; the comparison in
            // checkLicenseHash then gives false.
            if ((arrHash == null) || (arrHash.Length == 0)) return string.Empty;

            // Return value as readable string
            StringBuilder objHashValue = new StringBuilder();
            foreach (Byte bytHashPart in arrHash)
            {
                // Each byte gives two uppercase hex digits, so the 16-byte MD5 hash becomes 32
                // characters; for example, byte 10 becomes "0A".
                objHashValue.Append(string.Format("{0:X2}", bytHashPart));
            }

            return objHashValue.ToString();
        }

        private string getRTFPath()
        {
            // Remove release directory
            string strResult = Application.StartupPath;
            // Three trailing folders are cut at the platform's directory separator, so
            // "C:\a\b\c\d\e" becomes "C:\a\b".
            strResult = strResult.Substring(0, strResult.LastIndexOf(Path.DirectorySeparatorChar));

            // Remove configuration name directory
            strResult = strResult.Substring(0, strResult.LastIndexOf(Path.DirectorySeparatorChar));

            // Remove the solution folder
            strResult = strResult.Substring(0, strResult.LastIndexOf(Path.DirectorySeparatorChar));

            // FullVersionInfo.rtf and OrderForm.rtf are looked up in this folder; a startup path
            // with fewer than three separators makes LastIndexOf return -1, and Substring then
            // throws.
            return strResult;
        }

        private void loadPersistenceData()
        {
            FileStream objInput = new FileStream(strPathToPersistenceFile, FileMode.Open, FileAccess.Read);

            MemoryStream objBuffer = new MemoryStream();
            BinaryReader objInputReader = new BinaryReader(objInput);
            BinaryWriter objBufferWriter = new BinaryWriter(objBuffer);

            // The whole file is copied into memory first, with its length cast to int, and is
            // deserialized from that buffer.
            objBufferWriter.Write(objInputReader.ReadBytes((int)objInput.Length));

            // Writing left the buffer's position at its end, so it must be rewound or Deserialize
            // would find nothing to read.
            objBuffer.Position = 0;

            XmlSerializer objSerializer = new XmlSerializer(objPersistence.GetType());
            // Throws if the XML does not match the Persistence type; on success the loaded object
            // replaces the one the field was created with.
            objPersistence = (Persistence)objSerializer.Deserialize(objBuffer);

            objInput.Close();
        }

        private void savePersistenceData()
        {
            // FileMode.Create truncates an existing file, so the XML written here replaces all
            // earlier content; the SolidLicense folder must already exist, because FileStream does
            // not create it.
            FileStream objFileStream = new FileStream(strPathToPersistenceFile, FileMode.Create, FileAccess.Write);
            objFileStream.Position = objFileStream.Length;

            XmlSerializer objSerializer = new XmlSerializer(objPersistence.GetType());
            objSerializer.Serialize(objFileStream, objPersistence);

            objFileStream.Close();
        }
    }
}
