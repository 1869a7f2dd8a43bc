' Holds the label printer program's settings as properties of a class built on the Westwind
' AppConfiguration base: reader, printer, label-tag encoding, shift, window and SQL connection
' values. The constructor fills the defaulted properties through SetDefaults, so each holds a
' value before the base class loads stored values over them. OnCreateDefaultProvider points the
' base class at LabelPrinter.config in the data folder, creating that folder first, and names four
' properties to be stored encrypted. The key for that encryption comes from GetEncryptionKey,
' which creates a random key file on first use and reads the same file on every later call.
Imports System.ComponentModel
Imports Westwind.Utilities.Configuration

Public Class AppConfig
	Inherits AppConfiguration

	Friend Const AppFolderName As String = "LabelPrinter"
	''' <summary>
	''' Assigned only inside OnCreateDefaultProvider, so it stays Nothing until the base class has
	''' asked for its provider.
	''' </summary>
	Friend _configFilePath As String

	''' <summary>
	''' Point is a structure and cannot be a Const, so this default, like the TimeSpan ones, is a
	''' Shared ReadOnly field.
	''' </summary>
	Private Shared ReadOnly DefaultLocation As Point = New Point(84, 88)
	Private Const DefaultWindowState As FormWindowState = FormWindowState.Normal
	Private Const DefaultVerboseLoggingEnabled As Boolean = False

	Public Sub New()
		SetDefaults()
	End Sub

	Public Shared Function CreateConfiguration() As AppConfig
		Return New AppConfig()
	End Function

#Region "RG900"

	Private Const DefaultInstalledResourceCode As String = "VszE3PyWU0sG/AwIowG+JPE7SRSE1dmElTzA26m7uJo="
	Private Const DefaultInstalledResourceCode2 As String = "IuRt0b0Wzqjnj3dIbqMTrD+K8PVMfD9WvHN7IAE8ktQ="
	Private Const DefaultInstalledResourceCode3 As String = "8nGhIr9CMMfCF7TLimb4tDJbnBghYn3KFpJP/zLWqnE="
	Private Const DefaultRG900_SerialNumber As String = ""

	Private Const DefaultRG900_Antenna As Byte = 1
	Private Const DefaultRG900_TxPower_dBm As Double = 21

	Public Property RG900_SerialNumber As String
	Public Property RG900_BvsSQLSerialNumber As String

	Public Property RG900_Antenna As Byte

	Public Property RG900_TxPower_dBm As Double

#End Region

	Public Property PrinterIPAddress As String
	Private Const DefaultPrinterIpAddress As String = "172.16.0.5"

#Region "Label Printer"

	Public Property PrinterColorMode As Byte
	Public Property PrinterColors As Byte
	Public Property PrinterColorOnResidue As Byte
	Public Property AITooFast As Boolean

#End Region

#Region "M5e"

	Public Property M5eReaderUri As String
	Private Const DefaultM5eReaderUri As String = "tmr:///COM1"

	Public Property M5eConnectAutomatically As Boolean
	Private Const DefaultM5eConnectAutomatically As Boolean = True

	''' <summary>
	''' Antenna numbers separated by commas.
	''' </summary>
	Public Property M5eAllowedAntennas As String
	Private Const DefaultM5eAllowedAntennas As String = "1"

	Public Property M5eLogLevel As RenleTro.Logger.LogLevel
	Public Property M5e_LP_Password As String
	Public Property PrintVolts As Double

#End Region

	Public Property LogLevel As RenleTro.Logger.LogLevel
	Public Property CWSCommLogLevel As RenleTro.Logger.LogLevel

	''' <summary>
	''' Cyphered form of the password that opens the options with master configuration.
	''' </summary>
	Public Property ConfigurationPassword As String

#Region "CALVENEX96"

	Public Property LabelTagUMIBitSet As Boolean
	Private Const DefaultLabelTagUMIBitSet As Boolean = True

	Public Property CALVENEX96_FilterValue As Byte
	Private Const DefaultCALVENEX96_FilterValue As Byte = 0

	Public Property CALVENEX96_MfrCode As Byte
	Private Const DefaultCALVENEX96_MfrCode As Byte = 2

	Public Property CALVENEX96_PlantCode As Byte
	Private Const DefaultCALVENEX96_PlantCode As Byte = 0

	Public Property CALVENEX96_StationId As Byte
	Private Const DefaultCALVENEX96_StationId As Byte = 0

	Public Property CALVENEX96_ProcCode As Byte
	''' <summary>
	''' Byte.MinValue is 0, so this default matches the other CALVENEX96 defaults of 0.
	''' </summary>
	Private Const DefaultCALVENEX96_ProcCode As Byte = Byte.MinValue

#End Region

#Region "CWS Communication"

	Public Property LastStartShiftDateTime As Date

	Public Property LastShiftNum As Integer
	Private Const DefaultLastShiftNum As Integer = 0

	''' <summary>
	''' UInt16 holds 0 through 65535, so a stored value outside that range cannot be represented in
	''' this property.
	''' </summary>
	Public Property LastSerialNumber As UInt16
	Private Const DefaultLastSerialNumber As UInt16 = 0

	Public Property LastItemNumber As String
	Private Const DefaultLastItemNumber As String = ""

	Public Property Shift1StartTime As TimeSpan
	''' <summary>
	''' The three-argument TimeSpan is hours, minutes, seconds: shift 1 defaults to 00:05, shift 2
	''' to 05:35 and shift 3 to 16:05.
	''' </summary>
	Private Shared ReadOnly DefaultShift1StartTime As TimeSpan = New TimeSpan(0, 5, 0)

	Public Property Shift2StartTime As TimeSpan
	Private Shared ReadOnly DefaultShift2StartTime As TimeSpan = New TimeSpan(5, 35, 0)

	Public Property Shift3StartTime As TimeSpan
	Private Shared ReadOnly DefaultShift3StartTime As TimeSpan = New TimeSpan(16, 5, 0)

	Public Property CoreEndpointName As String
	Private Const DefaultCoreEndpointName As String = "netTcp_Core_bvrfid"

#End Region

	Public Property StationName As String
	Private Const DefaultStationName As String = ""

	Public Property Location As Point
	Public Property WindowState As FormWindowState

	Public Property VerboseLoggingEnabled As Boolean

	Public Property InstalledResourceCode As String
	Public Property InstalledResourceCode2 As String
	Public Property InstalledResourceCode3 As String

	Public Property InactivityTimeout As TimeSpan
	''' <summary>
	''' Unlike the other defaults this one is a per-instance field. Its initializer runs before the
	''' constructor body calls SetDefaults, so SetDefaults already sees 22 hours here.
	''' </summary>
	Private ReadOnly DefaultInactivityTimeout As TimeSpan = New TimeSpan(22, 0, 0)

#Region "SQL"

	Public Property SQLDataSource As String
	Private Const DefaultSQLDataSource As String = "bvsrfid\SQLExpress"

	Public Property SQLInitialCatalog As String
	Private Const DefaultSQLInitialCatalog As String = "CWSSnapshot"

	Public Property SQLIntegratedSecurity As Boolean
	Private Const DefaultSQLIntegratedSecurity As Boolean = False

	Public Property SQLUser As String
	Private Const DefaultSQLUser As String = "bvrfid"

	Public Property SQLPassword As String
	' No password ships: the site sets its own in the settings file, where it is stored encrypted.
	Private Const DefaultSQLPassword As String = ""

	Public Property SQLTableName As String
	Private Const DefaultSQLTableName As String = "RFIDP1L1"

#End Region

	''' <summary>
	''' Public, so it can also be called later to put every property it touches back to its default.
	''' RG900_BvsSQLSerialNumber, the PrinterColor properties, AITooFast and PrintVolts are not
	''' assigned here and keep their type defaults: Nothing, 0 or False.
	''' </summary>
	Public Sub SetDefaults()

		' RG900
		RG900_SerialNumber = DefaultRG900_SerialNumber
		RG900_Antenna = DefaultRG900_Antenna
		RG900_TxPower_dBm = DefaultRG900_TxPower_dBm

		PrinterIPAddress = DefaultPrinterIpAddress

		' M5e
		M5eReaderUri = DefaultM5eReaderUri
		M5eConnectAutomatically = DefaultM5eConnectAutomatically
		M5eAllowedAntennas = DefaultM5eAllowedAntennas
		M5eLogLevel = RenleTro.Logger.LogLevel.Info
		M5e_LP_Password = ""
		LogLevel = RenleTro.Logger.LogLevel.Info
		CWSCommLogLevel = RenleTro.Logger.LogLevel.Info
		ConfigurationPassword = ""

		' CALVENEX96
		LabelTagUMIBitSet = DefaultLabelTagUMIBitSet
		CALVENEX96_FilterValue = DefaultCALVENEX96_FilterValue
		CALVENEX96_MfrCode = DefaultCALVENEX96_MfrCode
		CALVENEX96_PlantCode = DefaultCALVENEX96_PlantCode
		CALVENEX96_StationId = DefaultCALVENEX96_StationId
		CALVENEX96_ProcCode = DefaultCALVENEX96_ProcCode

		' CWS Communication
		LastStartShiftDateTime = Nothing
		LastShiftNum = DefaultLastShiftNum
		LastSerialNumber = DefaultLastSerialNumber
		LastItemNumber = DefaultLastItemNumber
		Shift1StartTime = DefaultShift1StartTime
		Shift2StartTime = DefaultShift2StartTime
		Shift3StartTime = DefaultShift3StartTime
		CoreEndpointName = DefaultCoreEndpointName

		StationName = DefaultStationName

		' Window/Form Settings
		Location = DefaultLocation
		WindowState = DefaultWindowState
		VerboseLoggingEnabled = DefaultVerboseLoggingEnabled

		InstalledResourceCode = DefaultInstalledResourceCode
		InstalledResourceCode2 = DefaultInstalledResourceCode2
		InstalledResourceCode3 = DefaultInstalledResourceCode3

		InactivityTimeout = DefaultInactivityTimeout

		' SQL
		SQLDataSource = DefaultSQLDataSource
		SQLInitialCatalog = DefaultSQLInitialCatalog
		SQLIntegratedSecurity = DefaultSQLIntegratedSecurity
		SQLUser = DefaultSQLUser
		SQLPassword = DefaultSQLPassword
		SQLTableName = DefaultSQLTableName
	End Sub

	''' <summary>
	''' The configData argument is not read. The provider is built from the section name, the fixed
	''' file path and the encryption settings.
	''' </summary>
	Protected Overrides Function OnCreateDefaultProvider(ByVal sectionName As String,
	                                                     ByVal configData As Object) As IConfigurationProvider
		Dim retval = New ConfigurationFileConfigurationProvider(Of AppConfig)()

		' The folder must exist before GetEncryptionKey runs further down, because that function
		' may write the key file into it.
		If Not IO.Directory.Exists(DatabaseSettings.GetDataFolderPath()) Then
			IO.Directory.CreateDirectory(DatabaseSettings.GetDataFolderPath())
		End If

		_configFilePath = IO.Path.Combine(
			DatabaseSettings.GetDataFolderPath(),
			"LabelPrinter.config")

		retval.ConfigurationSection = sectionName
		retval.ConfigurationFile = _configFilePath
		With retval
			' These names must match the property names exactly. Renaming one of those properties
			' without changing this string leaves it stored in plain text.
			.PropertiesToEncrypt = "RG900_SerialNumber,RG900_BvsSQLSerialNumber,SQLUser,SQLPassword"
			' If LabelPrinter.key is deleted or replaced, a new key is used, and values already
			' stored encrypted with the old key no longer decrypt to their original text.
			.EncryptionKey = GetEncryptionKey()
		End With
		Return retval
	End Function

	''' <summary>
	''' The key is this installation's own, made at random on the first start and kept in
	''' LabelPrinter.key beside the settings file, so nothing the program ships can decrypt them.
	''' </summary>
	Private Shared Function GetEncryptionKey() As String
		Dim keyFile As String = IO.Path.Combine(DatabaseSettings.GetDataFolderPath(), "LabelPrinter.key")
		If Not IO.File.Exists(keyFile) Then
			' key(31) declares 32 bytes, which Base64 encodes as a 44-character string.
			Dim key(31) As Byte
			Using random As New System.Security.Cryptography.RNGCryptoServiceProvider()
				random.GetBytes(key)
			End Using
			' The key is written only when the file is missing, so every later start reuses the
			' same key.
			IO.File.WriteAllText(keyFile, Convert.ToBase64String(key))
		End If
		' The key is read back from the file even right after it is written, so each call returns
		' exactly what is stored. Trim drops any whitespace or line break that was added when the
		' file was edited.
		Return IO.File.ReadAllText(keyFile).Trim()
	End Function

End Class
