Option Explicit On 

Imports System.IO
Imports System.Xml.Serialization ' Requires reference to System.Xml.dll.
Imports System.Security.Cryptography


Namespace ExampleForUsingLicenseDLL
Partial Public Class frmExample
	Inherits System.Windows.Forms.Form

	' Demo client product key.
	Private Const DEMO_CLIENT_PRODUKT_KEY As String = "YOUR_CLIENT_PRODUCT_KEY"

	' Demo license key.
	Private Const DEMO_LICENSE_KEY As String = "YOUR_DEMO_LICENSE_KEY"

	''' <summary>
	''' One License instance is used from Load through Closed, where release is called before the
	''' state is saved.
	''' </summary>
	Private objLicense As New ABTools.License.License
	''' <summary>
	''' loadPersistenceData replaces this instance with a deserialized one, so other code must read
	''' the field each time rather than keep a reference to it.
	''' </summary>
	Private objPersistence As New Persistence

	Private strPathToPersistenceFile As String
	''' <summary>
	''' This is True when no persistence file exists. It is passed to init and decides whether the
	''' DLL's times are captured.
	''' </summary>
	Private blnFirstStart As Boolean

	<System.STAThread()> Public Shared Sub Main()
		System.Windows.Forms.Application.Run(New frmExample())
	End Sub

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	''' <summary>
	''' The order matters: the customer data (demo key or loaded file) must be in objPersistence
	''' before init reads its license key, and init must run before the times and the license mode
	''' are queried.
	''' </summary>
	Private Sub frmExample_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		Dim objLicenseMode As ABTools.License.LicenseMode
		Dim objLicenseError As ABTools.License.LicenseError
		Dim objDemoCustomerData As ABTools.License.License.structCustomerData

		' Get the path where to store the License information.
		' eg. C:\Documents and Settings\[UserName]\Application Data
		strPathToPersistenceFile = System.Environment.GetFolderPath( _
			System.Environment.SpecialFolder.ApplicationData) & _
			"\SolidLicense\LicenseExamplePersistence.xml"

		' Check if it is the first start of the application.

		blnFirstStart = Not File.Exists(strPathToPersistenceFile)

		' On a first start, the demo license key stands in for a stored one. Later starts use
		' whatever key was saved, such as one entered through a dialog.
		If blnFirstStart = True Then ' First start of the application.

			' Create demo customer data.

			objDemoCustomerData = New ABTools.License.License.structCustomerData()

			objDemoCustomerData.strLicenseKey = DEMO_LICENSE_KEY

			objPersistence.CustomerData = objDemoCustomerData

		Else

			loadPersistenceData()

		End If

		' Check the License.dll for illegal modifications.

		If checkLicenseHash() = True Then

			txtInfo.Text = "License.dll is valid."

		Else

			txtInfo.Text = "License.dll is invalid."

		End If

		' Init License.dll.
		objLicenseError = objLicense.init(DEMO_CLIENT_PRODUKT_KEY, objPersistence.CustomerData.strLicenseKey, blnFirstStart, "en")

		' A non-zero LicenseError means init failed. Then no times are recorded, so after a failed
		' first start the file saved on close holds empty time values.
		If objLicenseError <> 0 Then

			txtInfo.Text &= vbCrLf & "An error (" & objLicenseError.ToString() & ") occured while initializing the License.dll."

		Else

			If blnFirstStart = True Then

				' The times are captured only on the first start. Later starts keep the values
				' loaded from the file, and Closed hands them back to the DLL.
				objPersistence.SystemTime = objLicense.getSystemTime()

				objPersistence.InstallationTime = objLicense.getInstallationTime()

			End If

		End If

		objLicenseMode = objLicense.getLicenseMode()

		' Every mode other than full version, including test and expired, opens the order dialog
		' at startup.
		If objLicenseMode <> ABTools.License.LicenseMode.chr_FullVersion Then

			showFullVersionDialog()

		Else

			displayLicenseInformation()

		End If

	End Sub

	Private Sub cmdShowFullVersionDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShowFullVersionDialog.Click
		showFullVersionDialog()
	End Sub

	Private Sub showFullVersionDialog()
		Dim objCustomerData As ABTools.License.License.structCustomerData
		Dim objAddressData As ABTools.License.License.structAddressData

		With objAddressData
			.strAddressLine1 = "Your mailing address"
			.strAddressLine2 = "Your mailing address"
			.strAddressLine3 = "Your mailing address"
			.strAddressLine4 = "Your mailing address"
			.strFaxNumber = "Your fax number"
		End With

		objCustomerData = objLicense.showFullVersionDialog(getRTFPath() & "\FullVersionInfo.rtf", getRTFPath() & "\OrderForm.rtf", objAddressData, "http://www.vendor.example/English/order/order.htm?LanguageID=%LanguageID%&ProgramID=%ProgramID%&LicenseID=%LicenseID%&HostID=%HostID%", "TestApplication")

		' An empty key means the dialog produced no license. The previous customer data is kept so
		' the stored key is not wiped.
		If objCustomerData.strLicenseKey <> String.Empty Then

			objPersistence.CustomerData = objCustomerData

		End If

		' displayLicenseInformation appends to txtInfo, so repeated dialog use adds more lines
		' instead of replacing them.
		displayLicenseInformation()
	End Sub

	Private Sub cmdShowRegistrationDialog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdShowRegistrationDialog.Click
		Dim objCustomerData As ABTools.License.License.structCustomerData

		' The stored customer data is passed in, and only a result with a non-empty key replaces
		' it.
		objCustomerData = objLicense.showRegistrationDialog(objPersistence.CustomerData)

		If objCustomerData.strLicenseKey <> String.Empty Then

			objPersistence.CustomerData = objCustomerData

		End If

		displayLicenseInformation()
	End Sub

	Private Sub frmExample_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
		Dim objLicenseError As ABTools.License.LicenseError
		Dim objLicenseError1 As ABTools.License.LicenseError

		' Each stored time is handed to the DLL. A non-zero error from either call shows the
		' warning, but release and the save still run afterward.
		objLicenseError = objLicense.setSystemTime(objPersistence.SystemTime)
		objLicenseError1 = objLicense.setInstallationTime(objPersistence.InstallationTime)

		If objLicenseError <> 0 Or objLicenseError1 <> 0 Then

			MessageBox.Show("System time was manipulated!", "Time error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning)

		End If

		objLicense.release()
		savePersistenceData()
	End Sub

	Private Function checkLicenseHash() As Boolean

		' The DLL file's hash is compared as a case-sensitive string. getMD5HashOfFile produces 32
		' uppercase hex digits, so the expected value must use the same form.
		Return getMD5HashOfFile(objLicense.getLicenseDLLPath()) = "B9538A3A17A6D649668494E97E6A40EA"

	End Function

	Private Sub displayLicenseInformation()
		' Only these three modes add text; any other mode leaves txtInfo unchanged.
		Select Case objLicense.getLicenseMode()
			Case ABTools.License.LicenseMode.chr_FullVersion
				txtInfo.Text &= vbCrLf & "The user has a registered full version licensed to " & _
					objPersistence.CustomerData.strLicenseeName & "."

			Case ABTools.License.LicenseMode.chr_TestVersion
				Dim shrDaysLeft As Short
				Dim strDaysLeft As String

				txtInfo.Text &= vbCrLf & "The user has a testing license."

				shrDaysLeft = objLicense.getNumberOfDaysToExpiration()

				strDaysLeft = shrDaysLeft.ToString()

				txtInfo.Text &= vbCrLf & "The License expires in " & strDaysLeft & " days."

			Case ABTools.License.LicenseMode.chr_TestVersionExpired
				txtInfo.Text &= vbCrLf & "The test version has been expired or an error occured."

		End Select
	End Sub

	' MD5-Hash functions.

	Private Function getMD5HashOfFile(ByVal strFile As String) As String
		Dim objFileStream As FileStream
		Dim objHashProvider As MD5CryptoServiceProvider
		Dim arrbytHashValue() As Byte

		objFileStream = New FileStream(strFile, FileMode.Open, FileAccess.Read)
		objHashProvider = New MD5CryptoServiceProvider()

		arrbytHashValue = objHashProvider.ComputeHash(objFileStream)

		' An empty result can never match the expected hash, so checkLicenseHash then returns
		' False.
		If arrbytHashValue Is Nothing OrElse arrbytHashValue.Length = 0 Then
			Return String.Empty
		Else
			Dim bytHashPart As Byte
			Dim objOutput As New System.Text.StringBuilder()

			For Each bytHashPart In arrbytHashValue
				' X2 pads each byte to two uppercase hex digits, so byte 10 becomes "0A" and the
				' 16-byte MD5 becomes 32 characters.
				objOutput.Append(String.Format("{0:X2}", bytHashPart))
			Next

			Return objOutput.ToString()
		End If
	End Function

	Private Function getRTFPath() As String
		Dim strPath As String

		strPath = System.Windows.Forms.Application.StartupPath
		' Two parent levels are removed from the startup folder, so C:\App\bin\Debug gives C:\App.
		' If the path has fewer than two separators, LastIndexOf returns -1 and Substring throws.
		strPath = strPath.Substring(0, strPath.LastIndexOf(Path.DirectorySeparatorChar))
		strPath = strPath.Substring(0, strPath.LastIndexOf(Path.DirectorySeparatorChar))

		Return strPath
	End Function

	' Store and restore persitence information with a XML database file.

	Private Sub loadPersistenceData()
		' The whole file is copied into memory before deserializing. The CType to Integer limits
		' this to files whose length fits in an Integer.
		Dim objReadFileStream As New FileStream(strPathToPersistenceFile, FileMode.Open, FileAccess.Read)
		Dim objMemoryStream As New MemoryStream
		Dim objBinaryReader As New BinaryReader(objReadFileStream)
		Dim objBinaryWriter As New BinaryWriter(objMemoryStream)

		' Copy the xml database file to the memory stream.

		objBinaryWriter.Write(objBinaryReader.ReadBytes(CType(objReadFileStream.Length, Integer)))

		' Writing left the position at the end, so the stream is rewound; otherwise Deserialize
		' would find no data to read.
		objMemoryStream.Position = 0

		Dim objXmlSerializer As New XmlSerializer(objPersistence.GetType)

		' The field now points to a new object, and the demo defaults are not used.
		objPersistence = CType(objXmlSerializer.Deserialize(objMemoryStream), Persistence)

		objReadFileStream.Close()

	End Sub

	Private Sub savePersistenceData()
		' FileMode.Create empties any existing file, so each save replaces the whole content, and
		' the position set next stays at 0.
		Dim objFileStream As New FileStream(strPathToPersistenceFile, FileMode.Create, FileAccess.Write)

		objFileStream.Position = objFileStream.Length

		' Create the new database and append it to the file stream.

		Dim objXmlSerializer As New XmlSerializer(objPersistence.GetType)

		' This writes whatever objPersistence holds at close, including customer data accepted
		' from the dialogs.
		objXmlSerializer.Serialize(objFileStream, objPersistence)

		objFileStream.Close()
	End Sub

End Class
End Namespace
