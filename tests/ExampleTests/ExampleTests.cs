/*
 * Runs the example form through the licence component's dialogs, using a fresh configuration
 * folder for each test, and checks the form's info text and the XML persistence file. Each test
 * sets the answer fields and then calls start, which shows the form, lets a 100 ms timer pass each
 * newly opened dialog to answer, runs an optional action and returns the text. load then
 * deserializes the persistence file. SetUp and TearDown create and remove the folder, so no
 * installation record or persistence file carries over between tests.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using NUnit.Framework;
using License = ABTools.License.License;

namespace ExampleForUsingLicenseDLL
{
    /// <summary>
    /// Runs the C# program's form under Xvfb with ApplicationData in a new temporary folder; a
    /// timer answers the licence component's dialogs and the message box.
    /// </summary>
    [TestFixture, Apartment(System.Threading.ApartmentState.STA)]
    public class ExampleTests
    {
        /// <summary>
        /// The key the persistence file holds after starts that register no key. The tests only
        /// compare it.
        /// </summary>
        private const string DEMO_LICENSE_KEY = "TCZ-UD9KSCSLNQCQCXLN9KK3XLNW599H--L5SOIW";

        /// <summary>
        /// A temporary folder for each test, exported as XDG_CONFIG_HOME. .NET on Linux uses that
        /// variable for SpecialFolder.ApplicationData, so Installation.dat and the persistence file
        /// are written under this folder.
        /// </summary>
        private string strConfig;
        private string strSolidLicense;
        private string strPersistenceFile;
        private List<string> lstDialogs;
        private string strFullVersionText;
        private string strOrderUrl;
        /// <summary>
        /// The text of the button that answer clicks in the full version dialog. SetUp resets it to
        /// "Close", which leaves the dialog without a key.
        /// </summary>
        private string strFullVersionButton;
        private string strLicenseeName;
        private string strLicenseKey;

        [SetUp]
        public void SetUp()
        {
            strConfig = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", strConfig);
            strSolidLicense = Path.Combine(strConfig, "SolidLicense");
            strPersistenceFile = Path.Combine(strSolidLicense, "LicenseExamplePersistence.xml");
            strFullVersionButton = "Close";
        }

        [TearDown]
        public void TearDown()
        {
            // Deleting Installation.dat along with the folder means the next test's first init
            // records a new installation time.
            Directory.Delete(strConfig, true);
        }

        [Test]
        public void FirstStartShowsTrialAndNextStartLoadsIt()
        {
            string strText = start(null);
            // The installation was recorded moments ago, so the stub counts 30 - (int)0.0 = 30
            // days left.
            StringAssert.StartsWith("License.dll is invalid.\r\nThe user has a testing license.\r\nThe License expires in 30 days.", strText);
            StringAssert.Contains("The full version has no time limit.", strFullVersionText);
            Persistence objPersistence = load();
            Assert.AreEqual(DEMO_LICENSE_KEY, objPersistence.CustomerData.strLicenseKey);
            Assert.IsNotEmpty(objPersistence.SystemTime);
            Assert.IsNotEmpty(objPersistence.InstallationTime);

            // The second start reuses Installation.dat, which is less than a day old. The count
            // stays 30, and the installation time read back must equal the first one.
            StringAssert.Contains("The License expires in 30 days.", start(null));
            CollectionAssert.DoesNotContain(lstDialogs, "Time error");
            Assert.AreEqual(objPersistence.InstallationTime, load().InstallationTime);
        }

        [Test]
        public void FullVersionButtonAppendsLicenseInformationAndKeepsKey()
        {
            string strText = start(frmExample => click(frmExample, "cmdShowFullVersionDialog"));
            // One expiry line comes from the start and one from the button, so the count is 2.
            Assert.AreEqual(2, strText.Split('\n').Count(strLine => strLine.StartsWith("The License expires in 30 days.")));
            Assert.AreEqual(DEMO_LICENSE_KEY, load().CustomerData.strLicenseKey);
        }

        [Test]
        public void RegisteredKeyIsSavedAndEmptyKeyKeepsIt()
        {
            // Register from the full version dialog at the first start
            strFullVersionButton = "Register";
            strLicenseeName = "Jane Doe";
            strLicenseKey = "KEY-1";
            // The Register click opens the Registration dialog inside the full version dialog, and
            // a later tick fills it with Jane Doe and KEY-1.
            StringAssert.Contains("The user has a testing license.", start(null));
            Assert.AreEqual("KEY-1", load().CustomerData.strLicenseKey);

            // The next start hands the key to init; the registration dialog with an empty key keeps it
            strFullVersionButton = "Close";
            strLicenseeName = "John Doe";
            strLicenseKey = string.Empty;
            start(frmExample => click(frmExample, "cmdShowRegistrationDialog"));
            // The stub replaces %LicenseID% with the key given to init, so this shows that the
            // saved key reached the next start.
            StringAssert.Contains("LicenseID=KEY-1&", strOrderUrl);
            CollectionAssert.Contains(lstDialogs, "Registration");
            License.structCustomerData objCustomerData = load().CustomerData;
            Assert.AreEqual("KEY-1", objCustomerData.strLicenseKey);
            // The dialog returned an empty key, and the saved data kept both the old key and the
            // old name rather than John Doe.
            Assert.AreEqual("Jane Doe", objCustomerData.strLicenseeName);
        }

        [Test]
        public void SystemTimeInTheFutureShowsWarningAndSaves()
        {
            start(null);
            Persistence objPersistence = load();
            // Set one day ahead, so at the next start the saved system time lies after the clock.
            objPersistence.SystemTime = DateTime.Now.AddDays(1).ToString("s");
            using (FileStream objOutput = File.Create(strPersistenceFile)) new XmlSerializer(typeof(Persistence)).Serialize(objOutput, objPersistence);

            // The file is deleted once the form is shown. The file that load reads must therefore
            // have been written later in start, and it must still carry the future time.
            start(frmExample => File.Delete(strPersistenceFile));
            CollectionAssert.Contains(lstDialogs, "Time error");
            Assert.AreEqual(objPersistence.SystemTime, load().SystemTime);
        }

        [Test]
        public void InstallationMoreThan30DaysAgoShowsExpired()
        {
            Directory.CreateDirectory(strSolidLicense);
            // Written in the "s" format that the stub parses. init keeps an existing record, so 31
            // elapsed days exceed the 30-day trial and the mode is expired.
            File.WriteAllText(Path.Combine(strSolidLicense, "Installation.dat"), DateTime.Now.AddDays(-31).ToString("s"));
            StringAssert.EndsWith("The test version has been expired or an error occured.", start(null));
        }

        /// <summary>
        /// Shows the form, runs objAction on it, closes it and returns the text box's text.
        /// </summary>
        private string start(Action<Form> objAction)
        {
            Example frmExample = new Example();
            lstDialogs = new List<string>();
            // A Windows Forms timer ticks on the UI thread only while a message loop runs, for
            // example inside a modal ShowDialog.
            Timer tmrAnswer = new Timer();
            tmrAnswer.Interval = 100;
            tmrAnswer.Tick += delegate
            {
                // Answered outside the tick, so that a dialog opened by the answer is answered too
                foreach (Form frmDialog in Application.OpenForms.Cast<Form>().Where(frmForm => frmForm != frmExample && frmForm.Tag == null).ToArray())
                {
                    // The tag stops a dialog that is still open at the next tick from being
                    // answered twice.
                    frmDialog.Tag = "answered";
                    frmDialog.BeginInvoke(new Action<Form>(answer), frmDialog);
                }
            };
            tmrAnswer.Start();
            frmExample.Show();
            if (objAction != null) objAction(frmExample);
            // Read before Close, because closing a form shown with Show also disposes it.
            string strText = frmExample.Controls["txtInfo"].Text;
            frmExample.Close();
            // Stops the timer so that it can't answer a later start's forms against this
            // frmExample.
            tmrAnswer.Dispose();
            return strText;
        }

        private void answer(Form frmDialog)
        {
            lstDialogs.Add(frmDialog.Text);
            // The full version dialog, whose controls carry the names rtbText and txtOrderUrl that
            // the stub gives them.
            if (frmDialog.Text == "TestApplication")
            {
                strFullVersionText = frmDialog.Controls["rtbText"].Text;
                strOrderUrl = frmDialog.Controls["txtOrderUrl"].Text;
                // First throws if no button has that text. "Register" opens the Registration
                // dialog modally inside this click.
                frmDialog.Controls.OfType<Button>().First(cmdButton => cmdButton.Text == strFullVersionButton).PerformClick();
            }
            else if (frmDialog.Text == "Registration")
            {
                frmDialog.Controls["txtLicenseeName"].Text = strLicenseeName;
                frmDialog.Controls["txtLicenseKey"].Text = strLicenseKey;
                ((Button)frmDialog.AcceptButton).PerformClick();
            }
            else
            {
                // Any other dialog, such as the Time error one, is only closed.
                frmDialog.Close();
            }
        }

        private static void click(Form frmExample, string strButton)
        {
            ((Button)frmExample.Controls[strButton]).PerformClick();
        }

        private Persistence load()
        {
            // Throws if no persistence file was written.
            using (FileStream objInput = File.OpenRead(strPersistenceFile)) return (Persistence)new XmlSerializer(typeof(Persistence)).Deserialize(objInput);
        }
    }
}
