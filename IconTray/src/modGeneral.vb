Imports System.Security.Cryptography
Imports System.Collections
Imports System.IO
Imports System.Management
Imports System.Text.RegularExpressions
Imports System.Windows.Forms

Module modGeneral

#Region "Application info"
    ''' <summary>
    ''' Read once, when the module is first used.
    ''' </summary>
    Public sAppPath As String = Application.StartupPath
    Public lSSIndex As Integer
    Public DisplayImage As frmDisplayImage
    Public BlankScreen As New frmBlankScreen
    Public sProgramName As String
    Public sVersion As String
    Public sProductURL As String
    Public sConfigFile As String
    Public sWallPapers As String
    Public sCategories As String
    Public sRegFile As String
    Public sInitialRegLine As String
    Public sMachineID As String
    Public sEvaluationID As String
    Public sRegistrationID As String
    Public sSelectedImage As String
    Public sFirstRun As String = Nothing
    Public REGCODE As String
    Public bRegister As Boolean
    Public bCancelflag As Boolean
    Public bSSCancel As Boolean
    Public dtFirstRunDate As Date
    ''' <summary>
    ''' Holds settings as string values keyed by name, such as "Settings_UseTurboBrowser".
    ''' </summary>
    Public hshAppSettings As New Hashtable 'settings

    Public nDaysRemain As Integer
    ' Initialize size of thumbnail
    Public nThumbWidth As Integer
    Public nThumbHeight As Integer

    Public nBMWidth As Integer
    Public nBMHeight As Integer
#End Region

#Region "Encrypt & Decrypt"
    ''' <summary>
    ''' The 8-byte key and IV used by Encrypt and Decrypt, matching the 8-byte key and block size
    ''' DES requires.
    ''' </summary>
    Private KEY_64() As Byte = {&H11, &H22, &H33, &H44, &H55, &H66, &H77, &H88}
    Private IV_64() As Byte = {&H88, &H77, &H66, &H55, &H44, &H33, &H22, &H11}

    'TRIPLE DES keys
    Private KEY_192() As Byte = {&H1, &H2, &H3, &H4, &H5, &H6, &H7, &H8, &H9, &HA, &HB, &HC, &HD, &HE, &HF, &H10, &H11, &H12, &H13, &H14, &H15, &H16, &H17, &H18}
    Private IV_192() As Byte = {&H18, &H17, &H16, &H15, &H14, &H13, &H12, &H11, &H10, &HF, &HE, &HD, &HC, &HB, &HA, &H9, &H8, &H7, &H6, &H5, &H4, &H3, &H2, &H1}

    'Encrypts a text string.
    Public Function Encrypt(ByVal value As String) As String
        Dim sEncrString As String = Nothing
        ' Both "" and Nothing return Nothing, because Visual Basic treats Nothing as equal to "".
        If value = "" Then Return Nothing
        Dim objDES As New System.Security.Cryptography.DESCryptoServiceProvider
        Dim oEncrStream As New System.IO.MemoryStream()

        Try
            Dim oEncr As New System.Security.Cryptography.CryptoStream(oEncrStream, objDES.CreateEncryptor(KEY_64, IV_64), CryptoStreamMode.Write)
            Dim sw As New System.IO.StreamWriter(oEncr)
            sw.Write(value)
            ' The writer is flushed first so every character reaches the crypto stream before
            ' FlushFinalBlock pads and writes the last block. For example, "hello" becomes 5 UTF-8
            ' bytes, is padded to one 8-byte block and comes out as 12 Base64 characters.
            sw.Flush()
            oEncr.FlushFinalBlock()
            oEncrStream.Flush()
            ' GetBuffer can return an array larger than the data written, so the length limits the
            ' output to the real ciphertext bytes.
            sEncrString = Convert.ToBase64String(oEncrStream.GetBuffer(), 0, CInt(oEncrStream.Length))
        Catch ex As Exception
            ' On any error the message is shown and Nothing is returned.
            MessageBox.Show(ex.Message)
        End Try
        Return sEncrString
    End Function
    ''' <summary>
    ''' Decrypts an encrypted string.
    ''' </summary>
    Public Function Decrypt(ByVal value As String) As String
        Dim UnsginedStr As String = Nothing
        If value = "" Then Return Nothing
        Dim objDES As New System.Security.Cryptography.DESCryptoServiceProvider
        Try
            ' Text that is not valid Base64 throws here and lands in the Catch, so Decrypt returns
            ' Nothing.
            Dim byt As Byte() = Convert.FromBase64String(value)
            Dim oEncr As CryptoStream
            Dim oEncrStream As New MemoryStream(byt)

            oEncr = New CryptoStream(oEncrStream, objDES.CreateDecryptor(KEY_64, IV_64), CryptoStreamMode.Read)
            Dim sr As New StreamReader(oEncr)
            ' StreamReader decodes the bytes as UTF-8 by default, matching the writer in Encrypt.
            UnsginedStr = sr.ReadToEnd()
        Catch ex As Exception
            ' The two Base64 length errors are recognized by their message text and ignored
            ' silently. Any other error is shown. Either way, the result is Nothing.
            If ex.Message = "Invalid length for a Base-64 string." Or ex.Message = "Invalid length for a Base-64 char array." Then
            Else
                MessageBox.Show(ex.Message, "ERROR", MessageBoxButtons.OK)
            End If
        End Try
        Return UnsginedStr
    End Function
#End Region

#Region "Get Machine ID"
    ''' <summary>
    ''' Builds a pipe-separated string of processor details from WMI. Each processor found adds its
    ''' six fields. Several processors are joined with no separator between them, and no processors
    ''' gives Nothing.
    ''' </summary>
    Public Function sGetMachineID() As String
        ' This local hides the module-level sMachineID, so the field is not set here.
        Dim sMachineID As String = Nothing
        Dim queryCollection As ManagementObjectCollection
        Dim query As ManagementObjectSearcher

        ' get CPU data
        query = New ManagementObjectSearcher("Select * from Win32_Processor")
        queryCollection = query.Get()
        For Each moCPU As ManagementObject In queryCollection
            ' Appending to Nothing behaves like appending to "", so the first value starts the
            ' string.
            sMachineID += moCPU.Item("SystemName") 'system name
            sMachineID += "|" & moCPU.Item("Name").ToString.Trim() 'processor name
            sMachineID += "|" & moCPU.Item("DeviceID")
            sMachineID += "|" & moCPU.Item("ProcessorID")
            sMachineID += "|" & moCPU.Item("Manufacturer")
            sMachineID += "|" & moCPU.Item("Caption")
        Next moCPU
        Return sMachineID
    End Function
#End Region

#Region "ParseLine"
    Public Function ParseLine(ByVal oneLine As String, ByVal sDelimiter As String) As String()
        ' The delimiter is used as a regular-expression pattern, so a caller wanting a literal "."
        ' or "|" must escape it. For example, ParseLine("a,b", ",") returns {"a", "b"}.
        Dim rx As Regex = New Regex(sDelimiter)

        Return rx.Split(oneLine)
    End Function
#End Region

End Module
