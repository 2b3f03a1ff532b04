Option Explicit On

Namespace ExampleForUsingLicenseDLL
' Runs the Visual Basic program's form under Xvfb with ApplicationData in a new temporary
' folder; a timer answers the licence component's dialogs and the message box.
<TestFixture(), Apartment(System.Threading.ApartmentState.STA)> Public Class frmExampleTests

	Private Const DEMO_LICENSE_KEY As String = "YOUR_DEMO_LICENSE_KEY"

	Private strConfig As String
	Private strSolidLicense As String
	Private strPersistenceFile As String
	Private lstDialogs As List(Of String)
	Private strFullVersionText As String
	Private strOrderUrl As String
	Private strFullVersionButton As String
	Private strLicenseeName As String
	Private strLicenseKey As String

	''' <summary>
	''' Each test gets its own random folder, so no persistence file or Installation.dat carries
	''' over between tests; the folder path is only computed here. Resetting strFullVersionButton to
	''' "Close" makes the full version dialog close without registering unless a test says
	''' otherwise.
	''' </summary>
	<SetUp()> Public Sub SetUp()
		strConfig = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
		System.Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", strConfig)
		strSolidLicense = Path.Combine(strConfig, "SolidLicense")
		strPersistenceFile = Path.Combine(strSolidLicense, "LicenseExamplePersistence.xml")
		strFullVersionButton = "Close"
	End Sub

	<TearDown()> Public Sub TearDown()
		' Deletes the folder recursively, together with everything the form wrote into it.
		Directory.Delete(strConfig, True)
	End Sub

	<Test()> Public Sub FirstStartShowsTrialAndNextStartLoadsIt()
		Dim strText As String = start(Nothing)
		StringAssert.StartsWith("License.dll is invalid." & vbCrLf & "The user has a testing license." & vbCrLf & "The License expires in 30 days.", strText)
		StringAssert.Contains("The full version has no time limit.", strFullVersionText)
		Dim objPersistence As Persistence = load()
		Assert.AreEqual(DEMO_LICENSE_KEY, objPersistence.CustomerData.strLicenseKey)
		Assert.IsNotEmpty(objPersistence.SystemTime)
		Assert.IsNotEmpty(objPersistence.InstallationTime)

		' The second start must read the stored installation time rather than write a new one, and
		' it must raise no time error.
		StringAssert.Contains("The License expires in 30 days.", start(Nothing))
		CollectionAssert.DoesNotContain(lstDialogs, "Time error")
		Assert.AreEqual(objPersistence.InstallationTime, load().InstallationTime)
	End Sub

	<Test()> Public Sub FullVersionButtonAppendsLicenseInformationAndKeepsKey()
		Dim strText As String = start(Sub(frmExample) click(frmExample, "cmdShowFullVersionDialog"))
		' One expiry line comes from startup and one is appended by the button, which gives 2;
		' splitting on LF keeps each line's start intact even with CRLF endings.
		Assert.AreEqual(2, strText.Split(vbLf).Count(Function(strLine) strLine.StartsWith("The License expires in 30 days.")))
		Assert.AreEqual(DEMO_LICENSE_KEY, load().CustomerData.strLicenseKey)
	End Sub

	<Test()> Public Sub RegisteredKeyIsSavedAndEmptyKeyKeepsIt()
		' Register from the full version dialog at the first start
		strFullVersionButton = "Register"
		strLicenseeName = "Jane Doe"
		strLicenseKey = "KEY-1"
		StringAssert.Contains("The user has a testing license.", start(Nothing))
		Assert.AreEqual("KEY-1", load().CustomerData.strLicenseKey)

		' The next start hands the key to init; the registration dialog with an empty key keeps it
		strFullVersionButton = "Close"
		strLicenseeName = "John Doe"
		strLicenseKey = String.Empty
		start(Sub(frmExample) click(frmExample, "cmdShowRegistrationDialog"))
		' The order URL carries the key saved at the first start, which shows that the stored key
		' reached the second start.
		StringAssert.Contains("LicenseID=KEY-1&", strOrderUrl)
		CollectionAssert.Contains(lstDialogs, "Registration")
		Dim objCustomerData As ABTools.License.License.structCustomerData = load().CustomerData
		Assert.AreEqual("KEY-1", objCustomerData.strLicenseKey)
		Assert.AreEqual("Jane Doe", objCustomerData.strLicenseeName)
	End Sub

	<Test()> Public Sub SystemTimeInTheFutureShowsWarningAndSaves()
		start(Nothing)
		Dim objPersistence As Persistence = load()
		objPersistence.SystemTime = DateTime.Now.AddDays(1).ToString("s")
		Using objOutput As FileStream = File.Create(strPersistenceFile)
			Dim objXmlSerializer As New XmlSerializer(GetType(Persistence))
			objXmlSerializer.Serialize(objOutput, objPersistence)
		End Using

		' Deleting the file after the form has loaded means the later load only succeeds if the
		' form writes the file again, and the asserted value shows that the future time is kept.
		start(Sub(frmExample) File.Delete(strPersistenceFile))
		CollectionAssert.Contains(lstDialogs, "Time error")
		Assert.AreEqual(objPersistence.SystemTime, load().SystemTime)
	End Sub

	<Test()> Public Sub InstallationMoreThan30DaysAgoShowsExpired()
		Directory.CreateDirectory(strSolidLicense)
		' Uses a sortable "s" timestamp 31 days back, one day past the 30-day trial.
		File.WriteAllText(Path.Combine(strSolidLicense, "Installation.dat"), DateTime.Now.AddDays(-31).ToString("s"))
		StringAssert.EndsWith("The test version has been expired or an error occured.", start(Nothing))
	End Sub

	' Shows the form, runs objAction on it, closes it and returns the text box's text.
	Private Function start(ByVal objAction As Action(Of Form)) As String
		Dim frmExample As New frmExample()
		Dim tmrAnswer As New System.Windows.Forms.Timer()
		' Reset on each start so that assertions only see dialogs from the latest start.
		lstDialogs = New List(Of String)
		tmrAnswer.Interval = 100
		AddHandler tmrAnswer.Tick, Sub()
			' Answered outside the tick, so that a dialog opened by the answer is answered too
			For Each frmDialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(frmForm) frmForm IsNot frmExample AndAlso frmForm.Tag Is Nothing).ToArray()
				frmDialog.Tag = "answered"
				frmDialog.BeginInvoke(New Action(Of Form)(AddressOf answer), frmDialog)
			Next
		End Sub
		tmrAnswer.Start()
		frmExample.Show()
		' A modal dialog opened during Show or the action runs its own message loop, and the timer
		' ticks and answers it inside that loop.
		If objAction IsNot Nothing Then objAction(frmExample)
		' Read before Close, while the form and its controls are still available.
		Dim strText As String = frmExample.Controls("txtInfo").Text
		frmExample.Close()
		' Disposing the timer stops it from answering forms of a later start.
		tmrAnswer.Dispose()
		Return strText
	End Function

	''' <summary>
	''' Records every dialog title; the "TestApplication" dialog is answered with the button whose
	''' text is strFullVersionButton, and First throws if no button has that text.
	''' </summary>
	Private Sub answer(ByVal frmDialog As Form)
		lstDialogs.Add(frmDialog.Text)
		If frmDialog.Text = "TestApplication" Then
			strFullVersionText = frmDialog.Controls("rtbText").Text
			strOrderUrl = frmDialog.Controls("txtOrderUrl").Text
			frmDialog.Controls.OfType(Of Button)().First(Function(cmdButton) cmdButton.Text = strFullVersionButton).PerformClick()
		ElseIf frmDialog.Text = "Registration" Then
			frmDialog.Controls("txtLicenseeName").Text = strLicenseeName
			frmDialog.Controls("txtLicenseKey").Text = strLicenseKey
			' Submits through the dialog's accept button with the name and key set in the fields.
			CType(frmDialog.AcceptButton, Button).PerformClick()
		Else
			' Any other dialog, such as a message box or a time error, is simply closed.
			frmDialog.Close()
		End If
	End Sub

	Private Shared Sub click(ByVal frmExample As Form, ByVal strButton As String)
		' Looks the button up by name among the form's direct controls.
		CType(frmExample.Controls(strButton), Button).PerformClick()
	End Sub

	''' <summary>
	''' Opening the file throws if the form never wrote it, so each call also checks that the file
	''' exists.
	''' </summary>
	Private Function load() As Persistence
		Using objInput As FileStream = File.OpenRead(strPersistenceFile)
			Dim objXmlSerializer As New XmlSerializer(GetType(Persistence))
			Return CType(objXmlSerializer.Deserialize(objInput), Persistence)
		End Using
	End Function

End Class
End Namespace
