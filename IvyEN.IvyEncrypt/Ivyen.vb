Option Strict On

Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Security.Cryptography
Imports System.IO
Imports Microsoft.VisualBasic

Public Class IvyEn
    Implements IDisposable

    Private mError As String = String.Empty
    Private mPassword As String = String.Empty
    Private mWriteErrorsToApplicationEventLog As Boolean
    Private mUseKeyFile As Boolean

    Private mPathToKeyFile As String = String.Empty

#Region "   Propertys"
    ''' <summary>
    ''' The path to and including the Key File.
    ''' </summary>
    ''' <returns> Path to the key file only </returns>
    Public Property PathToKeyFile() As String
        Get
            Return mPathToKeyFile
        End Get
        Set(ByVal Value As String)
            mPathToKeyFile = Value
            mUseKeyFile = Len(Value) > 0
        End Set
    End Property

    ''' <summary>
    ''' true or false... Turns Error loging on or off ...
    ''' writes to application event log
    ''' </summary>
    ''' <value> writes to the event log, default=false </value>
    ''' <returns> A Boolean </returns>
    Public Property ErrorsToEventLog() As Boolean
        Get
            Return mWriteErrorsToApplicationEventLog
        End Get
        Set(ByVal Value As Boolean)
            mWriteErrorsToApplicationEventLog = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns Notice/Error message (default = String.Empty) = 0
    ''' </summary>
    ''' <value> Sets the error code... for info error only ... default "0" </value>
    ''' <returns> Error code... </returns>
    Public Property ErrorCode() As String
        Get
            Return mError
        End Get
        Set(ByVal Value As String)
            mError = Value
        End Set
    End Property
    ''' <summary>
    ''' The Passkey (password) to be used during encryption or decryption
    ''' </summary>
    ''' <value> This property is used to specify the password/pass phrase for encrypting/decrypting data </value>
    ''' <remarks>This property is used to specify the password/pass phrase for encrypting/decrypting data </remarks>
    Public WriteOnly Property PasswordKey() As String
        Set(ByVal strPassK As String)
            mPassword = strPassK
        End Set
    End Property


#End Region

#Region "   Methods"
    ''' <summary>
    ''' Call this method to release the instance of the Ivy Encryprion Engine (Key)
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            GC.SuppressFinalize(Me)
        Catch ex As Exception
            'failed
        End Try
    End Sub

    Private Function CreateIGP(ByVal str As String) As String
        'NOTE: many of errors can be logged to event log
        Dim a As Integer
        Dim aluder As New ArrayList
        Dim x As Integer
        Dim reChar As String
        Dim reValue As Double
        Dim padcount As Integer
        Dim inne As Decimal
        Dim yy As String = String.Empty
        If str Is Nothing OrElse str.Length = 0 Then
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("CreateIGP:Null Value Error w341469", "IvyEN", EventLogEntryType.Error)
            Me.ErrorCode = "CreateIGP:Null Value Error w341469"
            Exit Function
        End If

        Try
            For x = 0 To str.Length - 1
                yy = String.Empty
                yy = Mid(str.ToString(), x + 1, 1).ToString()
                aluder.Add(AscW(yy))
            Next
            For a = 0 To aluder.Count - 1
                reValue += CType(aluder(a), Double)
            Next a

            reValue = System.Convert.ToDouble(Math.Round(CType(CInt(Math.Ceiling(32 * reValue)), Decimal), 0))

            For a = 0 To aluder.Count - 1
                reValue += CType(aluder(a), Integer) * CType(Math.Ceiling(CType((str.Length * 3), Double)), Integer)
            Next
            inne = CDec(reValue) * Integer.MaxValue
            Dim reverseb As String = Me.ReverseText(System.Convert.ToString(inne, New System.Globalization.CultureInfo("", False)))
            reChar = inne.ToString()
            reChar = reChar + reverseb.ToString()
            padcount = Math.Max(0, 32 - (reChar.Length))
            Dim ss As String = StrDup(padcount, "~")
            Dim zz As String = Left(reChar.ToString() + ss.ToString, 32)
            aluder.Clear()
            aluder = Nothing
            yy = String.Empty
            Return zz
        Catch ex As System.OverflowException
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("GetSetAluder:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
        End Try
    End Function
    ''' <summary>
    '''  Use this method for encryption. Pass the original string to be encrypted as a String type to your function.
    '''     ex.   encrypted = Text2Encrypt(string)
    '''    The string will be returned to you as encrypted
    ''' </summary>
    ''' <returns>returns the encrypted string</returns>
    Public Function Text2Encrypt(ByVal sText As String) As String
        Try
            Me.ErrorCode = "0"
            If sText Is Nothing OrElse sText.Length = 0 Then
                If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("Null value for Ivy.Text2Encrypt:sText.", "Ivy", EventLogEntryType.Error)
                Me.ErrorCode = "Null value for Ivy.Text2Encrypt:sText"
                Exit Function
            End If
            If mPassword.Length = 0 AndAlso Me.mUseKeyFile = False Then
                If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("Null value for property PasswordKey. You must provide a password", "Ivy", EventLogEntryType.Error)
                Me.ErrorCode = "Null value for property PasswordKey. You must provide a password"
                Exit Function
            End If
            Dim eNewStr As String = String.Empty : Dim oldStr As String = String.Empty
            oldStr = sText.ToString()
            If mPathToKeyFile.Length > 0 AndAlso Me.mUseKeyFile = True Then
                Dim txt As String = ReadKeyFile(mPathToKeyFile.ToString())
                eNewStr = EncryptString(oldStr.ToString(), txt.ToString)
                eNewStr = EncryptString(eNewStr.ToString(), CreateIGP(txt.ToString()).ToString)
                txt = String.Empty : txt = Nothing
            Else
                eNewStr = EncryptString(oldStr.ToString(), mPassword.ToString())
                eNewStr = EncryptString(eNewStr.ToString(), CreateIGP(mPassword.ToString()).ToString)
            End If
            oldStr = String.Empty : oldStr = Nothing
            Return eNewStr.ToString()
        Catch ex As System.Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("Text2Encrypt:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Use this method for decryption. Pass the encrypted string to be decrypted as a string type to your function.
    '''     ex.  decrypted = Text2Decrypt(string)
    '''     The string will be returned to you as decrypted original string
    ''' </summary>
    ''' <param name="sText">pass a string to be decrypted</param>
    ''' <returns>returns a decrypted string</returns>
    ''' <remarks>You must have the exact same password/pass phrase or exact match to key file that was provided during the encryption process that produced parameter argument of method Text2Decrypt to get back your original string that was produced by Text2Encrypt</remarks>
    Public Function Text2Decrypt(ByVal sText As String) As String
        Try
            Me.ErrorCode = "0"
            If sText Is Nothing OrElse sText.Length = 0 Then
                If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("Null value for Ivy.Text2Decrypt:sText.", "Ivy", EventLogEntryType.Error)
                Me.ErrorCode = "Null value for Ivy.Text2Decrypt:sText."
                Exit Function
            End If
            If mPassword.Length = 0 AndAlso Me.mUseKeyFile = False Then
                If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("Null value for property PasswordKey. You must provide a password", "Ivy", EventLogEntryType.Error)
                Me.ErrorCode = "Null value for property PasswordKey. You must provide a password"
                Exit Function
            End If
            Dim a As String = String.Empty
            If mPathToKeyFile.Length > 0 AndAlso Me.mUseKeyFile = True Then
                Dim txt As String = ReadKeyFile(mPathToKeyFile.ToString())
                a = DecryptString(sText.ToString(), CreateIGP(txt.ToString()).ToString)
                a = DecryptString(a.ToString(), txt.ToString())
                txt = String.Empty : txt = Nothing
            Else
                a = DecryptString(sText.ToString(), CreateIGP(mPassword.ToString()).ToString)
                a = DecryptString(a.ToString(), mPassword.ToString())
            End If
            Me.mPassword = String.Empty
            Return a.ToString()
        Catch ex As System.Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("Text2Decrypt:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Reverses the order of Characters in a string.
    ''' </summary>
    ''' <param name="stringtext">String to be reversed</param>
    ''' <returns>returns a string of reversed characters of the string that is passed to this method</returns>
    Public Function ReverseText(ByVal stringtext As String) As String
        'NOTE: many of Ivy encryption errors can be logged to event log
        Try
            If stringtext Is Nothing OrElse stringtext.Length = 0 Then
                If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("Null value for Ivy.ReverseText:stringtext.", "Ivy", EventLogEntryType.Error)
                Me.ErrorCode = "Null value for Ivy.ReverseText:stringtext"
                Exit Function
            End If
            Me.ErrorCode = "0"
            Return StrReverse(stringtext.ToString())
        Catch ex As Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("ReverseText:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Tries to read the key file into a string
    ''' </summary>
    ''' <param name="PathToKeyFile"> path to the key file </param>
    ''' <returns> string that may be used as a passkey</returns>
    Private Function ReadKeyFile(ByVal PathToKeyFile As String) As String
        Try
            If System.IO.File.Exists(PathToKeyFile.ToString()) Then
                Dim klFile As New System.IO.StreamReader(PathToKeyFile.ToString())
                ReadKeyFile = klFile.ReadToEnd().ToString()
                klFile.Close()
                klFile = Nothing
            Else
                Me.ErrorCode = "Key File not found"
                If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("ReadKeyFile:Key File not found", "Ivy", EventLogEntryType.Error)
            End If
            PathToKeyFile = String.Empty
            Return ReadKeyFile
        Catch ex As IOException
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("ReadKeyFile:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Creates a new GUID each time called. Formating is Microsoft Word and Excel Compatibal
    ''' </summary>
    ''' <returns> a new GUID created by Crypto RNG </returns>
    Public Function MakeGUID() As String
        Try
            Me.ErrorCode = "0"
            Return CType("{" + Guid.NewGuid.ToString() + "}".ToString(), String)
        Catch ex As Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("Embed Code Injection L1:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
        End Try
    End Function
    ''' <summary>
    ''' Creates a new secure password using the Microsoft cryptography RNG.
    ''' </summary>
    ''' <param name="IGPlength">Sets the length of the password.</param>
    ''' <returns>Returns a strong password of specified size.</returns>
    Public Function GenerateRandomPassword(ByVal IGPlength As Integer) As String
        If IGPlength <= 0 Then
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("GenerateRandomPassword:Value can not be <=0", "IvyEN", EventLogEntryType.Error)
            Me.ErrorCode = "GenerateRandomPassword:Value can not be <=0"
            Exit Function
        End If
        Try
            Dim low As String = String.Empty
            Dim tmpByte As Byte() = New Byte(4096) {}
            Dim IPGtmp As String = String.Empty
            Dim rngP As New Security.Cryptography.RNGCryptoServiceProvider
            rngP.GetBytes(tmpByte)
            low = CType(System.Convert.ToBase64String(tmpByte), String).ToString()
            Dim e As Integer = IGPlength
            Dim x As Integer = CType(Int((4096 * Rnd()) + 1), Integer)
            While e <> 0
                If x <= 1 Then x = 2
                IPGtmp += Mid(low, x - 1, 1).ToString()
                x = CType(Int((4096 * Rnd()) + 1), Integer)
                e -= 1
            End While
            Array.Clear(tmpByte, 0, 0)
            tmpByte = Nothing
            low = String.Empty
            Dim gp As String = Left(IPGtmp.ToString(), IGPlength)
            IPGtmp = String.Empty
            Return gp
        Catch ex As Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("GenerateRandomPassword:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()

        End Try
    End Function
    ''' <summary>
    ''' Creates a new secure password using the Microsoft cryptography RNG.
    ''' </summary>
    ''' <param name="IGPlength">Sets the length of the password.</param>
    ''' <param name="zType"> Gives the ability to encrypt the output data with the Ivy Encryption Engine </param>
    ''' <returns>Returns a strong password of specified size.</returns>
    Public Function GenerateRandomPassword(ByVal IGPlength As Integer, ByVal zType As Short) As String
        If IGPlength <= 0 Then
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("GenerateRandomPassword:Value can not be <=0", "IvyEN", EventLogEntryType.Error)
            Me.ErrorCode = "GenerateRandomPassword:Value can not be <=0"
            Exit Function
        End If
        Try
            Dim low As String = String.Empty
            Dim tmpByte As Byte() = New Byte(4096) {}
            Dim IPGtmp As String = String.Empty
            Dim rngP As New Security.Cryptography.RNGCryptoServiceProvider
            rngP.GetBytes(tmpByte)
            low = CType(System.Convert.ToBase64String(tmpByte), String).ToString()
            Dim e As Integer = IGPlength
            Dim x As Integer = CType(Int((4096 * Rnd()) + 1), Integer)
            While e <> 0
                If x <= 1 Then x = 2
                IPGtmp += Mid(low, x - 1, 1).ToString()
                x = CType(Int((4096 * Rnd()) + 1), Integer)
                e -= 1
            End While
            If zType = 1 Then IPGtmp = EncryptString(IPGtmp.ToString(), "default")
            Array.Clear(tmpByte, 0, 0)
            tmpByte = Nothing
            low = String.Empty
            'an encrypted password is returned whole, so it can still be decrypted
            Dim gp As String = If(zType = 1, IPGtmp, Left(IPGtmp.ToString(), IGPlength))
            IPGtmp = String.Empty
            GenerateRandomPassword = gp
        Catch ex As Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("GenerateRandomPassword:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()

        End Try
    End Function
    ''' <summary>
    ''' Creates a new secure password using the Microsoft cryptography RNG.
    ''' </summary>
    ''' <param name="IGPlength">Sets the length of the password.</param>
    ''' <param name="zType"> Gives the ability to encrypt the output data with the Ivy Encryption Engine </param>
    ''' <param name="key"> Gives the ability to set the Ivy Encryption object with a Passkey when generating a random password </param>
    ''' <returns>Returns a strong password of specified size.</returns>
    Public Function GenerateRandomPassword(ByVal IGPlength As Integer, ByVal zType As Short, ByVal key As String) As String
        If IGPlength <= 0 Then
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("GenerateRandomPassword:Value can not be <=0", "IvyEN", EventLogEntryType.Error)
            Me.ErrorCode = "GenerateRandomPassword:Value can not be <=0"
            Exit Function
        End If
        Try
            Dim low As String = String.Empty
            Dim tmpByte As Byte() = New Byte(4096) {}
            Dim IPGtmp As String = String.Empty
            Dim rngP As New Security.Cryptography.RNGCryptoServiceProvider
            rngP.GetBytes(tmpByte)
            low = CType(System.Convert.ToBase64String(tmpByte), String).ToString()
            Dim e As Integer = IGPlength
            Dim x As Integer = CType(Int((4096 * Rnd()) + 1), Integer)
            While e <> 0
                If x <= 1 Then x = 2
                IPGtmp += Mid(low, x - 1, 1).ToString()
                x = CType(Int((4096 * Rnd()) + 1), Integer)
                e -= 1
            End While
            If zType = 1 Then IPGtmp = EncryptString(IPGtmp.ToString(), key.ToString())
            Array.Clear(tmpByte, 0, 0)
            tmpByte = Nothing
            low = String.Empty
            'an encrypted password is returned whole, so it can still be decrypted
            Dim gp As String = If(zType = 1, IPGtmp, Left(IPGtmp.ToString(), IGPlength))
            IPGtmp = String.Empty
            GenerateRandomPassword = gp
        Catch ex As Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("GenerateRandomPassword:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
        End Try
    End Function
    ''' <remarks>Encrypts strings only... returns base64 string</remarks>
    Private Function EncryptString(ByVal sText As String, ByVal HGP As String) As String
        Dim BytesIv() As Byte = New Byte(15) {114, 234, 11, 2, 132, 69, 11, 39, 233, 88, 255, 78, 23, 211, 22, 11}
        Dim old() As Byte
        Dim enc() As Byte
        Dim HGPBytes() As Byte
        Dim SZbuffer As Integer
        Dim HgpLength As Integer
        Dim CryptoStream As CryptoStream
        Dim ms As MemoryStream = New MemoryStream
        Dim cna As System.Security.Cryptography.RijndaelManaged
        Dim YaRANdomLen As String = String.Empty
        Try
            Me.ErrorCode = "0"
            sText = Me.StripNullCharacters(sText).ToString()
            'Convert the String to Bytes
            enc = System.Text.Encoding.UTF8.GetBytes(sText.ToCharArray())
            HgpLength = HGP.Length
            sText = String.Empty
            sText = Nothing
            '------------------------------------------------------------------------------------------
            'Validates the key, so your message may be encrypted.
            If HgpLength >= 32 Then
                HGP = Left(HGP, 32)
            Else
                'pads the string
                HgpLength = HGP.Length
                SZbuffer = 32 - HgpLength
                If SZbuffer <= 0 Then
                    If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("EncryptString:Value can not be <=0", "IvyEN", EventLogEntryType.Error)
                    Me.ErrorCode = "EncryptString:Value can not be <=0"
                    Exit Function
                End If
                YaRANdomLen = StrDup(SZbuffer, "w")
                HGP = HGP + YaRANdomLen.ToString()
            End If
            'Convert the Pervious Key to Bytes
            HGPBytes = System.Text.Encoding.ASCII.GetBytes(HGP.ToCharArray())
            Try
                'use CryptoStream & a Memory Stream to do the encryption
                cna = New System.Security.Cryptography.RijndaelManaged
                CryptoStream = New CryptoStream(ms, cna.CreateEncryptor(HGPBytes, BytesIv), CryptoStreamMode.Write)
                CryptoStream.Write(enc, 0, enc.Length)
                CryptoStream.FlushFinalBlock()
                'Get the encrypted bytes
                old = ms.ToArray()
                ms.Close()
                CryptoStream.Close()
            Catch
                'shit happened and it failed
            End Try
            YaRANdomLen = String.Empty
            YaRANdomLen = Nothing
            '----------------------------------------------------------------------------------------------------------
            Return CType((System.Convert.ToBase64String(old)), String).ToString()
        Catch ex As System.Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("EncryptString:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
        Finally
            ms = Nothing
            old = Nothing
            enc = Nothing
            BytesIv = Nothing
            HGPBytes = Nothing
            HGP = String.Empty
            HGP = Nothing
        End Try
    End Function

    ''' <remarks>Decrypts strings only... returns string</remarks>
    Private Function DecryptString(ByVal dText As String, ByVal HGP As String) As String


        Dim BytesIv() As Byte = New Byte(15) {114, 234, 11, 2, 132, 69, 11, 39, 233, 88, 255, 78, 23, 211, 22, 11}
        Dim old() As Byte
        Dim dec() As Byte
        Dim HGPBytes() As Byte
        Dim CryptoStream As CryptoStream
        Dim ms As MemoryStream
        Dim cna As New System.Security.Cryptography.RijndaelManaged
        Dim YaRANdomLen As String = String.Empty

        Try
            Dim lenOLDhgp As Integer = HGP.Length
            Dim szbuffer As Integer = 32 - lenOLDhgp
            old = Convert.FromBase64String(dText.ToString())
            dText = String.Empty
            dText = Nothing
            If lenOLDhgp >= 32 Then
                HGP = Left(HGP, 32)
            Else
                'pads the string
                lenOLDhgp = HGP.Length
                szbuffer = 32 - lenOLDhgp
                If szbuffer <= 0 Then
                    If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("DecryptString:Value can not be <=0", "IvyEN", EventLogEntryType.Error)
                    Me.ErrorCode = "DecryptString:Value can not be <=0"
                    Exit Function
                End If
                YaRANdomLen = StrDup(szbuffer, "w")
                HGP = HGP + YaRANdomLen.ToString()
            End If
            'Convert the Pervious Key to Bytes
            HGPBytes = System.Text.Encoding.ASCII.GetBytes(HGP.ToCharArray())
            dec = New Byte(old.Length) {}
            Try
                'use CryptoStream & a Memory Stream to do the decryption
                ms = New MemoryStream(old)
                CryptoStream = New CryptoStream(ms, cna.CreateDecryptor(HGPBytes, BytesIv), CryptoStreamMode.Read)
                CryptoStream.Read(dec, 0, dec.Length)

                ms.Close()
                CryptoStream.Close()
            Catch
                'a wrong key or damaged text: release the stream and report the failure
                ms.Close()
                Throw
            End Try
            '----------------------------------------------------------------------------------------------------------
            YaRANdomLen = String.Empty
            YaRANdomLen = Nothing
            Return CType(Me.StripNullCharacters(System.Text.Encoding.UTF8.GetString(dec)), String)
        Catch ex As System.Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("DecryptString: " + ex.Message.ToString(), "Ivy", EventLogEntryType.Warning)
            Me.ErrorCode = ex.Message.ToString()
        Finally
            cna = Nothing
            old = Nothing
            dec = Nothing
            BytesIv = Nothing
            HGPBytes = Nothing
            HGP = String.Empty
            HGP = Nothing
        End Try
    End Function
    ''' <summary>
    ''' This is a fix... it removes nulls in strings after encryption or decryption.
    ''' </summary>
    ''' <returns>returns a string after null removal</returns>
    ''' <remarks>Clean up routine</remarks>
    Private Function StripNullCharacters(ByVal vstrStringWithNulls As String) As String
        Dim intLocation As Integer = 1
        Dim strWork As String
        Try
            Me.ErrorCode = "0"
            strWork = vstrStringWithNulls.ToString()
            Do While intLocation > 0
                intLocation = InStr(intLocation, strWork.ToString(), Chr(0))    'Find the position of the first null
                If intLocation > 0 Then
                    'Found one, remove it
                    strWork = Left$(strWork.ToString(), (intLocation - 1)) & Right$(strWork.ToString(), (strWork.Length - intLocation))
                End If
                'Ensure that the end piece does not have a bad char
                If intLocation > strWork.Length Then
                    Exit Do
                End If
            Loop
            '-----------------------------------------------------------------------------------------------------------------
            Return strWork.ToString()
        Catch ex As System.Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("Remove Nulls:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
            'An error... let us know that we took one!
        End Try
    End Function

    Private Sub WriteToEventLog(ByVal Entry As String, _
                            Optional ByVal AppName As String = "Ivy Encryption Engine", _
                            Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, _
                            Optional ByVal LogName As String = "Application")

        Dim objEventLog As New EventLog()
        Try
            'Register the App as an Event Source 
            If Not EventLog.SourceExists(AppName) Then
                EventLog.CreateEventSource(AppName, LogName)
            End If
            objEventLog.Source = AppName
            objEventLog.WriteEntry(Entry, EventType)
        Catch Ex As Exception
            Me.ErrorCode = "Unable to write to event log"
        Finally
            objEventLog.Dispose()
            objEventLog = Nothing
        End Try
    End Sub
#End Region

End Class
