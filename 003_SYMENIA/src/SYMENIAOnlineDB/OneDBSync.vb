Namespace SYMENIAOnlineDB
    ''' <summary>
    ''' Serves only as a container for the status enumerations used by OneDBUser and the sync code.
    ''' </summary>
    Public Class OneDBSync

        ''' <summary>
        ''' No explicit values are given, so EXCEPTION is 0. An unassigned variable of this type
        ''' therefore reads as EXCEPTION.
        ''' </summary>
        Public Enum SYS_LOGIN_STATUS
            EXCEPTION
            SUCCESS
            FAIL
        End Enum

        Public Enum SYSTEM_STATUS
            ''' <summary>
            ''' With NULL at -1, the following members count up from 0: INIT is 0 and ERR is 5.
            ''' </summary>
            NULL = -1
            INIT
            OBTAIN_DATA
            NEED_DOWNLOAD
            NEED_SYNC
            UPTODATE
            ERR
        End Enum

        Public Enum SYNC_TYPE
            NO
            DOWNLOAD
            SYNC
            NEWMODEL
            LOCAL
            CLOUD
        End Enum

        Public Enum SYNC_STATUS
            ''' <summary>
            ''' As in SYSTEM_STATUS, INIT becomes 0 and FORCESTOP becomes 6. NULL at -1 is the state
            ''' OneDBUser starts in and returns to on clean.
            ''' </summary>
            NULL = -1
            INIT
            START
            FINISH
            WAITING
            CANCEL
            ERR
            FORCESTOP
        End Enum

    End Class

    ''' <summary>
    ''' A project name plus its models. Each entry is a string array, and RemoveOneModel treats
    ''' element 0 as the model name.
    ''' </summary>
    Public Class OneSyncProject
        Implements ICloneable
        Public ProjectName As String = ""
        Public SyncModelLst As New List(Of String())

        ''' <summary>
        ''' The copy gets its own list, but it holds the same string arrays. Adding or removing
        ''' entries is independent between the two, while editing an element of an array shows in
        ''' both.
        ''' </summary>
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim aNewobj As New OneSyncProject
            aNewobj.MemberCopy(Me)
            Return aNewobj
        End Function

        Private Sub MemberCopy(ByVal obj As Object)
            Dim newObj As OneSyncProject = CType(obj, OneSyncProject)
            Me.ProjectName = newObj.ProjectName
            ' Cleared first so that a Nothing list on the source stays Nothing on the copy, rather
            ' than becoming an empty list.
            Me.SyncModelLst = Nothing
            If Not newObj.SyncModelLst Is Nothing Then
                Me.SyncModelLst = New List(Of String())
                For Each anObj In newObj.SyncModelLst
                    Me.SyncModelLst.Add(anObj)
                Next
            End If
        End Sub

        ''' <summary>
        ''' A non-negative index removes by position, and RemoveAt throws if the index is past the
        ''' end. A negative index removes the first entry whose element 0 equals modelname; later
        ''' duplicates stay, and no match changes nothing.
        ''' </summary>
        Public Sub RemoveOneModel(index As Integer, modelname As String)
            If index > -1 Then
                SyncModelLst.RemoveAt(index)
            Else
                For i As Integer = 0 To SyncModelLst.Count - 1
                    If SyncModelLst(i)(0) = modelname Then
                        SyncModelLst.RemoveAt(i)
                        Exit For

                    End If
                Next

            End If
        End Sub

    End Class

    ''' <summary>
    ''' Holds one user's login details together with the sync and cloud progress objects shown for
    ''' that session. clean returns it to a logged-out state.
    ''' </summary>
    Public Class OneDBUser

        Public Const MAX_UPLOAD_FILE_SIZE As Integer = 3000000
        Private _username As String = ""
        Private _password As String = ""
        Private _userfullname As String = ""
        Private _group As String = ""
        Private _privilege As String = ""
        Private _usercontrol As String = ""
        Private _filecontrol As String = ""
        Private _userid As Integer = 0
        ''' <summary>
        ''' No initializer, so this holds DateTime.MinValue until a login time is assigned.
        ''' </summary>
        Private _logintime As DateTime
        Private _SyncSetting As String = ""
        Private _SyncTime As String = ""
        Private _organization As String = ""

        ''' <summary>
        ''' The statuses start at NULL (-1), which separates "never set" from INIT (0).
        ''' </summary>
        Private _syncStatus As OneDBSync.SYNC_STATUS = OneDBSync.SYNC_STATUS.NULL
        Private _syncInfo As New OneSyncInformation
        Private _SV5Info As New OneSV5CloudInformation
        Private _systemStatus As OneDBSync.SYSTEM_STATUS = OneDBSync.SYSTEM_STATUS.NULL
        Private _syncCount As Integer = 0

        Public Property username() As String
            Get
                Return _username
            End Get
            Set(ByVal value As String)
                _username = value
            End Set
        End Property

        Public Property password() As String
            Get
                Return _password
            End Get
            Set(ByVal value As String)
                _password = value
            End Set
        End Property

        Public Property userfullname() As String
            Get
                Return _userfullname
            End Get
            Set(ByVal value As String)
                _userfullname = value
            End Set
        End Property

        Public Property group() As String
            Get
                Return _group
            End Get
            Set(ByVal value As String)
                _group = value
            End Set
        End Property

        Public Property userid() As Integer
            Get
                Return _userid
            End Get
            Set(ByVal value As Integer)
                _userid = value
            End Set
        End Property

        Public Property logintime() As DateTime
            Get
                Return _logintime
            End Get
            Set(ByVal value As DateTime)
                _logintime = value
            End Set
        End Property

        Public Property privilege() As String
            Get
                Return _privilege
            End Get
            Set(ByVal value As String)
                _privilege = value
            End Set
        End Property

        Public Property usercontrol() As String
            Get
                Return _usercontrol
            End Get
            Set(ByVal value As String)
                _usercontrol = value
            End Set
        End Property

        Public Property filecontrol() As String
            Get
                Return _filecontrol
            End Get
            Set(ByVal value As String)
                _filecontrol = value
            End Set
        End Property

        Public Property SyncSetting() As String
            Get
                Return _SyncSetting
            End Get
            Set(ByVal value As String)
                _SyncSetting = value
            End Set
        End Property

        Public Property SyncTime() As String
            Get
                Return _SyncTime
            End Get
            Set(ByVal value As String)
                _SyncTime = value
            End Set
        End Property

        Public Property Organization() As String
            Get
                Return _organization
            End Get
            Set(ByVal value As String)
                _organization = value
            End Set
        End Property

        Public Property SyncStatus() As OneDBSync.SYNC_STATUS
            Get
                Return _syncStatus
            End Get
            Set(ByVal value As OneDBSync.SYNC_STATUS)
                _syncStatus = value
            End Set
        End Property

        Public Property SyncInformation() As OneSyncInformation
            Get
                Return _syncInfo
            End Get
            Set(ByVal value As OneSyncInformation)
                _syncInfo = value
            End Set
        End Property

        Public Property SV5CloudInformation() As OneSV5CloudInformation
            Get
                Return _SV5Info
            End Get
            Set(ByVal value As OneSV5CloudInformation)
                _SV5Info = value
            End Set
        End Property

        Public Property SystemStatus() As OneDBSync.SYSTEM_STATUS
            Get
                Return _systemStatus
            End Get
            Set(ByVal value As OneDBSync.SYSTEM_STATUS)
                _systemStatus = value
            End Set
        End Property

        Public Property SyncCount() As Integer
            Get
                Return _syncCount
            End Get
            Set(ByVal value As Integer)
                _syncCount = value
            End Set
        End Property

        ''' <summary>
        ''' String fields become Nothing here, whereas a new instance starts them as empty strings,
        ''' so callers may see either after a reset. The progress objects are replaced, not cleared,
        ''' so code holding the old instances keeps their contents.
        ''' </summary>
        Public Sub clean()
            _username = Nothing
            _password = Nothing
            _userfullname = Nothing
            _group = Nothing
            _privilege = Nothing
            _usercontrol = Nothing
            _filecontrol = Nothing
            _userid = 0
            ' Assigning Nothing to a DateTime stores DateTime.MinValue.
            _logintime = Nothing
            _SyncSetting = Nothing
            _SyncTime = Nothing
            _organization = Nothing

            _syncStatus = OneDBSync.SYNC_STATUS.NULL
            _syncInfo = New OneSyncInformation
            _SV5Info = New OneSV5CloudInformation
            _systemStatus = OneDBSync.SYSTEM_STATUS.NULL
            _syncCount = 0

        End Sub


    End Class

    Public Class OneDBErrorMsg
        Public ErrorMsg As String
        Public FunctionName As String
        Public OccurTime As DateTime
        Public Memo As String
    End Class

    Public Class OneSyncModelInfo
        Public aModel As SVSFEModels.SYMENIAProjectAndModel.OneModel
        Public attachmentList As New List(Of String)
    End Class

    ''' <summary>
    ''' Soil-fetch progress counters. The percentage is derived from them rather than stored.
    ''' </summary>
    Public Class OneSV5CloudInformation
        Public FinishedObtainSoilCount As Integer = 0
        Public TotalObtainSoilCount As Integer = 0
        Public TotalProjectCount As Integer = 0


        Public ReadOnly Property PercentObtainSoil() As Integer
            Get
                ' Nothing fetched yet reports 0%, unlike the upload and download percentages,
                ' which report 100% when their totals are zero.
                If TotalObtainSoilCount = 0 Then
                    Return 0
                End If
                ' "/" gives a Double and CInt rounds half to even. Example: 3 of 8 gives 300 / 8 =
                ' 37.5, which rounds to 38.
                Return CInt((FinishedObtainSoilCount * 100) / TotalObtainSoilCount)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Progress for one sync run. Totals are derived from the model lists, and the current project,
    ''' model and path fields feed the error messages.
    ''' </summary>
    Public Class OneSyncInformation
        Public FinishedDownloadModelCount As Integer = 0
        Public FinishedUploadModelCount As Integer = 0
        Public DownloadModelName As String = ""
        Public DownloadProjectName As String = ""
        Public DownloadModelPath As String = ""
        Public UploadModelName As String = ""
        Public UploadProjectName As String = ""
        Public UploadModelPath As String = ""
        Public Memo As String = ""
        Public ErrorLog As New List(Of String)
        Public DownloadModelList As New List(Of OneSyncModelInfo)
        Public UploadModelList As New List(Of OneSyncModelInfo)
        Public IsShareModel As Boolean = False
        Public ShareUserID As Integer = -1
        Public IsShareReadOnly As Boolean = True

        Public ReadOnly Property TotalDownloadModelCount() As Integer
            Get
                Return DownloadModelList.Count
            End Get
        End Property

        Public ReadOnly Property TotalUploadModelCount() As Integer
            Get
                Return UploadModelList.Count
            End Get
        End Property

        Public ReadOnly Property TotalSyncModelCount() As Integer
            Get
                Return TotalDownloadModelCount + TotalUploadModelCount
            End Get
        End Property

        ''' <summary>
        ''' An empty upload list counts as complete. Example: 1 of 3 gives 100 / 3 ≈ 33.3, which
        ''' CInt turns into 33.
        ''' </summary>
        Public ReadOnly Property PercentUploadModel() As Integer
            Get
                If TotalUploadModelCount = 0 Then
                    Return 100
                End If
                Return CInt((FinishedUploadModelCount * 100) / TotalUploadModelCount)
            End Get
        End Property

        Public ReadOnly Property PercentDownloadModel() As Integer
            Get
                If TotalDownloadModelCount = 0 Then
                    Return 100
                End If
                Return CInt((FinishedDownloadModelCount * 100) / TotalDownloadModelCount)
            End Get
        End Property

        ''' <summary>
        ''' The message is built from the current Upload* fields, so they must describe the failing
        ''' model before this is called.
        ''' </summary>
        Public Sub AddOneUploadError()
            Dim errorMsg As String = "Error Occurred: Project: " + UploadProjectName + " --> Model: " + UploadModelName + " Can not be UPLOAD! Please check model file on: " + UploadModelPath
            ErrorLog.Add(errorMsg)
        End Sub

        ''' <summary>
        ''' Same pattern as the upload error. The Download* fields must be set first.
        ''' </summary>
        Public Sub AddOneDownloadError()
            Dim errorMsg As String = "Error Occurred: Project: " + DownloadProjectName + " --> Model: " + DownloadModelName + " Can not be DOWNLOAD! Please check model file on: " + DownloadModelPath
            ErrorLog.Add(errorMsg)
        End Sub

        ''' <summary>
        ''' Resets counters, current names and paths, and all three lists. Memo and the share
        ''' settings keep their values.
        ''' </summary>
        Public Sub Clear()
            FinishedDownloadModelCount = 0
            FinishedUploadModelCount = 0
            DownloadModelName = ""
            DownloadProjectName = ""
            DownloadModelPath = ""
            UploadModelName = ""
            UploadProjectName = ""
            UploadModelPath = ""
            ErrorLog.Clear()
            DownloadModelList.Clear()
            UploadModelList.Clear()
        End Sub

    End Class

    ''' <summary>
    ''' Encrypts and decrypts strings with TripleDES. Text is handled as UTF-16 bytes, and
    ''' ciphertext is passed around as Base64.
    ''' </summary>
    Public NotInheritable Class Simple3Des
        Private TripleDes As New Security.Cryptography.TripleDESCryptoServiceProvider

        ''' <summary>
        ''' SHA1 yields 20 bytes, and ReDim Preserve fits them to the requested length. The default
        ''' 192-bit key needs 24 bytes, so 4 zero bytes are appended. The 64-bit block needs 8, so
        ''' the hash is cut to its first 8 bytes.
        ''' </summary>
        Private Function TruncateHash(ByVal key As String, ByVal length As Integer) As Byte()

            Dim sha1 As New Security.Cryptography.SHA1CryptoServiceProvider
            ' Hash the key
            Dim keyBytes() As Byte =
                System.Text.Encoding.Unicode.GetBytes(key)
            Dim hash() As Byte = sha1.ComputeHash(keyBytes)
            ' Truncate or pad the hash
            ReDim Preserve hash(length - 1)
            Return hash
        End Function
        ''' <summary>
        ''' Key and IV are both derived deterministically through TruncateHash. Two instances built
        ''' from the same key string can therefore decrypt each other's output.
        ''' </summary>
        Sub New(ByVal key As String)
            ' Initialize the crypto provider
            TripleDes.Key = TruncateHash(key, TripleDes.KeySize \ 8)
            TripleDes.IV = TruncateHash("", TripleDes.BlockSize \ 8)
        End Sub

        Public Function EncryptData(ByVal plaintext As String) As String

            ' Convert the plaintext string to a byte array.
            Dim plaintextBytes() As Byte =
                System.Text.Encoding.Unicode.GetBytes(plaintext)
            ' Create the stream.
            Dim ms As New System.IO.MemoryStream
            ' Create the encoder to write to the stream.
            Dim encStream As New Security.Cryptography.CryptoStream(ms,
                TripleDes.CreateEncryptor(),
                Security.Cryptography.CryptoStreamMode.Write)
            ' Use the crypto stream to write the byte array to the stream.
            encStream.Write(plaintextBytes, 0, plaintextBytes.Length)
            ' FlushFinalBlock writes the last, padded block into the memory stream. Without it,
            ' ms.ToArray would miss the tail of the ciphertext.
            encStream.FlushFinalBlock()
            ' Convert the encrypted stream to a printable string.
            Return Convert.ToBase64String(ms.ToArray)

        End Function

        ''' <summary>
        ''' Reverses EncryptData step by step. Input that is not valid Base64 throws a
        ''' FormatException before any decryption happens.
        ''' </summary>
        Public Function DecryptData(ByVal encryptedtext As String) As String
            ' Convert the encrypted text string to a byte array.
            Dim encryptedBytes() As Byte = Convert.FromBase64String(encryptedtext)
            ' Create the stream.
            Dim ms As New System.IO.MemoryStream
            ' Create the decoder to write to the stream.
            Dim decStream As New Security.Cryptography.CryptoStream(ms,
                TripleDes.CreateDecryptor(),
                Security.Cryptography.CryptoStreamMode.Write)
            ' Use the crypto stream to write the byte array to the stream.
            decStream.Write(encryptedBytes, 0, encryptedBytes.Length)
            ' The final block is flushed here as well, so the padding is removed before the bytes
            ' are read back as UTF-16 text.
            decStream.FlushFinalBlock()
            ' Convert the plaintext stream to a string.
            Return System.Text.Encoding.Unicode.GetString(ms.ToArray)
        End Function


    End Class
End Namespace
