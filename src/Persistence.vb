Option Explicit On 

Namespace ExampleForUsingLicenseDLL
''' <summary>
''' Holds the license state that frmExample writes to an XML file when it closes and reads back on
''' later starts. XmlSerializer works through these public read/write properties and the implicit
''' parameterless constructor.
''' </summary>
<Serializable()> Public Class Persistence

	''' <summary>
	''' The strLicenseKey from this value is passed to License.init at startup.
	''' </summary>
	Private objCustomerData As ABTools.License.License.structCustomerData
	Public Property CustomerData() As ABTools.License.License.structCustomerData
		Get
			Return objCustomerData
		End Get
		Set(ByVal Value As ABTools.License.License.structCustomerData)
			objCustomerData = Value
		End Set
	End Property

	Private strSystemTime As String
	Public Property SystemTime() As String
		Get
			Return strSystemTime
		End Get
		Set(ByVal Value As String)
			strSystemTime = Value
		End Set
	End Property

	Private strInstallationTime As String
	Public Property InstallationTime() As String
		Get
			Return strInstallationTime
		End Get
		Set(ByVal Value As String)
			strInstallationTime = Value
		End Set
	End Property

End Class
End Namespace
