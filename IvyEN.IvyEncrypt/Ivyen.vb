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
        Dim charCodes As New ArrayList
        Dim x As Integer
        Dim keyText As String
        Dim total As Double
        Dim padcount As Integer
        Dim product As Decimal
        Dim character As String = String.Empty
        If str Is Nothing OrElse str.Length = 0 Then
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("CreateIGP:Null Value Error w341469", "IvyEN", EventLogEntryType.Error)
            Me.ErrorCode = "CreateIGP:Null Value Error w341469"
            Exit Function
        End If

        Try
            For x = 0 To str.Length - 1
                character = String.Empty
                character = Mid(str, x + 1, 1)
                charCodes.Add(AscW(character))
            Next
            For a = 0 To charCodes.Count - 1
                total += CType(charCodes(a), Double)
            Next a

            total = System.Convert.ToDouble(Math.Round(CType(CInt(Math.Ceiling(32 * total)), Decimal), 0))

            For a = 0 To charCodes.Count - 1
                total += CType(charCodes(a), Integer) * str.Length * 3
            Next
            product = CDec(total) * Integer.MaxValue
            Dim reversed As String = Me.ReverseText(System.Convert.ToString(product, New System.Globalization.CultureInfo("", False)))
            keyText = product.ToString()
            keyText = keyText + reversed
            padcount = Math.Max(0, 32 - (keyText.Length))
            Dim padding As String = StrDup(padcount, "~")
            Dim passKey As String = Left(keyText + padding, 32)
            charCodes.Clear()
            charCodes = Nothing
            character = String.Empty
            Return passKey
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
            Dim encrypted As String = String.Empty
            If mPathToKeyFile.Length > 0 AndAlso Me.mUseKeyFile = True Then
                Dim keyText As String = ReadKeyFile(mPathToKeyFile)
                encrypted = EncryptString(sText, keyText.ToString)
                encrypted = EncryptString(encrypted.ToString(), CreateIGP(keyText.ToString()).ToString)
                keyText = String.Empty : keyText = Nothing
            Else
                encrypted = EncryptString(sText, mPassword)
                encrypted = EncryptString(encrypted.ToString(), CreateIGP(mPassword).ToString)
            End If
            Return encrypted.ToString()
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
            Dim decrypted As String = String.Empty
            If mPathToKeyFile.Length > 0 AndAlso Me.mUseKeyFile = True Then
                Dim keyText As String = ReadKeyFile(mPathToKeyFile)
                decrypted = DecryptString(sText, CreateIGP(keyText.ToString()).ToString)
                decrypted = DecryptString(decrypted.ToString(), keyText.ToString())
                keyText = String.Empty : keyText = Nothing
            Else
                decrypted = DecryptString(sText, CreateIGP(mPassword).ToString)
                decrypted = DecryptString(decrypted.ToString(), mPassword)
            End If
            Me.mPassword = String.Empty
            Return decrypted.ToString()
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
            Return StrReverse(stringtext)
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
            If System.IO.File.Exists(PathToKeyFile) Then
                Dim keyFile As New System.IO.StreamReader(PathToKeyFile)
                ReadKeyFile = keyFile.ReadToEnd()
                keyFile.Close()
                keyFile = Nothing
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
            Return "{" + Guid.NewGuid.ToString() + "}"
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
            Dim randomText As String = String.Empty
            Dim randomBytes As Byte() = New Byte(4096) {}
            Dim password As String = String.Empty
            Dim rng As New Security.Cryptography.RNGCryptoServiceProvider
            rng.GetBytes(randomBytes)
            randomText = System.Convert.ToBase64String(randomBytes)
            Dim remaining As Integer = IGPlength
            Dim x As Integer = CType(Int((4096 * Rnd()) + 1), Integer)
            While remaining <> 0
                If x <= 1 Then x = 2
                password += Mid(randomText, x - 1, 1)
                x = CType(Int((4096 * Rnd()) + 1), Integer)
                remaining -= 1
            End While
            Array.Clear(randomBytes, 0, 0)
            randomBytes = Nothing
            randomText = String.Empty
            Dim result As String = Left(password, IGPlength)
            password = String.Empty
            Return result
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
            Dim randomText As String = String.Empty
            Dim randomBytes As Byte() = New Byte(4096) {}
            Dim password As String = String.Empty
            Dim rng As New Security.Cryptography.RNGCryptoServiceProvider
            rng.GetBytes(randomBytes)
            randomText = System.Convert.ToBase64String(randomBytes)
            Dim remaining As Integer = IGPlength
            Dim x As Integer = CType(Int((4096 * Rnd()) + 1), Integer)
            While remaining <> 0
                If x <= 1 Then x = 2
                password += Mid(randomText, x - 1, 1)
                x = CType(Int((4096 * Rnd()) + 1), Integer)
                remaining -= 1
            End While
            If zType = 1 Then password = EncryptString(password, "default")
            Array.Clear(randomBytes, 0, 0)
            randomBytes = Nothing
            randomText = String.Empty
            'an encrypted password is returned whole, so it can still be decrypted
            Dim result As String = If(zType = 1, password, Left(password, IGPlength))
            password = String.Empty
            GenerateRandomPassword = result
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
            Dim randomText As String = String.Empty
            Dim randomBytes As Byte() = New Byte(4096) {}
            Dim password As String = String.Empty
            Dim rng As New Security.Cryptography.RNGCryptoServiceProvider
            rng.GetBytes(randomBytes)
            randomText = System.Convert.ToBase64String(randomBytes)
            Dim remaining As Integer = IGPlength
            Dim x As Integer = CType(Int((4096 * Rnd()) + 1), Integer)
            While remaining <> 0
                If x <= 1 Then x = 2
                password += Mid(randomText, x - 1, 1)
                x = CType(Int((4096 * Rnd()) + 1), Integer)
                remaining -= 1
            End While
            If zType = 1 Then password = EncryptString(password, key.ToString())
            Array.Clear(randomBytes, 0, 0)
            randomBytes = Nothing
            randomText = String.Empty
            'an encrypted password is returned whole, so it can still be decrypted
            Dim result As String = If(zType = 1, password, Left(password, IGPlength))
            password = String.Empty
            GenerateRandomPassword = result
        Catch ex As Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("GenerateRandomPassword:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
        End Try
    End Function
    ''' <remarks>Encrypts strings only... returns base64 string</remarks>
    Private Function EncryptString(ByVal sText As String, ByVal key As String) As String
        Dim BytesIv() As Byte = New Byte(15) {114, 234, 11, 2, 132, 69, 11, 39, 233, 88, 255, 78, 23, 211, 22, 11}
        Dim cipherBytes() As Byte
        Dim plainBytes() As Byte
        Dim keyBytes() As Byte
        Dim padLength As Integer
        Dim keyLength As Integer
        Dim CryptoStream As CryptoStream
        Dim ms As MemoryStream = New MemoryStream
        Dim rijndael As System.Security.Cryptography.RijndaelManaged
        Dim padding As String = String.Empty
        Try
            Me.ErrorCode = "0"
            sText = Me.StripNullCharacters(sText).ToString()
            'Convert the String to Bytes
            plainBytes = System.Text.Encoding.UTF8.GetBytes(sText.ToCharArray())
            keyLength = key.Length
            sText = String.Empty
            sText = Nothing
            '------------------------------------------------------------------------------------------
            'Validates the key, so your message may be encrypted.
            If keyLength >= 32 Then
                key = Left(key, 32)
            Else
                'pads the string
                keyLength = key.Length
                padLength = 32 - keyLength
                If padLength <= 0 Then
                    If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("EncryptString:Value can not be <=0", "IvyEN", EventLogEntryType.Error)
                    Me.ErrorCode = "EncryptString:Value can not be <=0"
                    Exit Function
                End If
                padding = StrDup(padLength, "w")
                key = key + padding
            End If
            'Convert the Pervious Key to Bytes
            keyBytes = System.Text.Encoding.ASCII.GetBytes(key.ToCharArray())
            Try
                'use CryptoStream & a Memory Stream to do the encryption
                rijndael = New System.Security.Cryptography.RijndaelManaged
                CryptoStream = New CryptoStream(ms, rijndael.CreateEncryptor(keyBytes, BytesIv), CryptoStreamMode.Write)
                CryptoStream.Write(plainBytes, 0, plainBytes.Length)
                CryptoStream.FlushFinalBlock()
                'Get the encrypted bytes
                cipherBytes = ms.ToArray()
                ms.Close()
                CryptoStream.Close()
            Catch
                'shit happened and it failed
            End Try
            padding = String.Empty
            padding = Nothing
            '----------------------------------------------------------------------------------------------------------
            Return System.Convert.ToBase64String(cipherBytes)
        Catch ex As System.Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("EncryptString:" + ex.Message.ToString(), "Ivy", EventLogEntryType.Error)
            Me.ErrorCode = ex.Message.ToString()
        Finally
            ms = Nothing
            cipherBytes = Nothing
            plainBytes = Nothing
            BytesIv = Nothing
            keyBytes = Nothing
            key = String.Empty
            key = Nothing
        End Try
    End Function

    ''' <remarks>Decrypts strings only... returns string</remarks>
    Private Function DecryptString(ByVal dText As String, ByVal key As String) As String


        Dim BytesIv() As Byte = New Byte(15) {114, 234, 11, 2, 132, 69, 11, 39, 233, 88, 255, 78, 23, 211, 22, 11}
        Dim cipherBytes() As Byte
        Dim plainBytes() As Byte
        Dim keyBytes() As Byte
        Dim CryptoStream As CryptoStream
        Dim ms As MemoryStream
        Dim rijndael As New System.Security.Cryptography.RijndaelManaged
        Dim padding As String = String.Empty

        Try
            Dim keyLength As Integer = key.Length
            Dim padLength As Integer = 32 - keyLength
            cipherBytes = Convert.FromBase64String(dText.ToString())
            dText = String.Empty
            dText = Nothing
            If keyLength >= 32 Then
                key = Left(key, 32)
            Else
                'pads the string
                keyLength = key.Length
                padLength = 32 - keyLength
                If padLength <= 0 Then
                    If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("DecryptString:Value can not be <=0", "IvyEN", EventLogEntryType.Error)
                    Me.ErrorCode = "DecryptString:Value can not be <=0"
                    Exit Function
                End If
                padding = StrDup(padLength, "w")
                key = key + padding
            End If
            'Convert the Pervious Key to Bytes
            keyBytes = System.Text.Encoding.ASCII.GetBytes(key.ToCharArray())
            plainBytes = New Byte(cipherBytes.Length) {}
            Try
                'use CryptoStream & a Memory Stream to do the decryption
                ms = New MemoryStream(cipherBytes)
                CryptoStream = New CryptoStream(ms, rijndael.CreateDecryptor(keyBytes, BytesIv), CryptoStreamMode.Read)
                CryptoStream.Read(plainBytes, 0, plainBytes.Length)

                ms.Close()
                CryptoStream.Close()
            Catch
                'a wrong key or damaged text: release the stream and report the failure
                ms.Close()
                Throw
            End Try
            '----------------------------------------------------------------------------------------------------------
            padding = String.Empty
            padding = Nothing
            Return Me.StripNullCharacters(System.Text.Encoding.UTF8.GetString(plainBytes))
        Catch ex As System.Exception
            If Me.mWriteErrorsToApplicationEventLog = True Then WriteToEventLog("DecryptString: " + ex.Message.ToString(), "Ivy", EventLogEntryType.Warning)
            Me.ErrorCode = ex.Message.ToString()
        Finally
            rijndael = Nothing
            cipherBytes = Nothing
            plainBytes = Nothing
            BytesIv = Nothing
            keyBytes = Nothing
            key = String.Empty
            key = Nothing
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
                intLocation = InStr(intLocation, strWork, Chr(0))    'Find the position of the first null
                If intLocation > 0 Then
                    'Found one, remove it
                    strWork = Left$(strWork, (intLocation - 1)) & Right$(strWork, (strWork.Length - intLocation))
                End If
                'Ensure that the end piece does not have a bad char
                If intLocation > strWork.Length Then
                    Exit Do
                End If
            Loop
            '-----------------------------------------------------------------------------------------------------------------
            Return strWork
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
