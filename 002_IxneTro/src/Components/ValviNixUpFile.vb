Namespace Components
''' <summary>
''' Holds one uploaded attachment's record as plain properties with no logic of its own. The upload
''' control fills it after saving the file, passes it to ValviNixSaveUpLoad, and stores the returned
''' number back in FileID. Every property reads and writes its backing field directly. Nothing is
''' checked or defaulted beyond the type's zero or Nothing.
''' </summary>
Public Class ValviNixUpFile
#Region "私有变量"
    ''' <summary>
    ''' Zero on a new object. The upload control assigns it from ValviNixSaveUpLoad's return value
    ''' only after the file is on disk.
    ''' </summary>
    Private _FileID As Integer
    ''' <summary>
    ''' A String, while FileID and ForumID are Integers. The upload control leaves it unset, so a
    ''' new record carries Nothing here.
    ''' </summary>
    Private _PostID As String
    Private _ForumID As Integer
    Private _UserName As String
    ''' <summary>
    ''' Holds the relative path rather than the uploaded name: the upload folder, then a year-month
    ''' folder, then timestamp digits, a dot and the extension. Server.MapPath resolves this path
    ''' when the file is saved.
    ''' </summary>
    Private _FileName As String
    ''' <summary>
    ''' Filled from CheckFileType: 1 image, 2 Flash, 3 audio, 4 video, 5 anything else. Codes 1 and
    ''' 2 make the editor tag embed FileName directly, while the rest link to the viewer page by
    ''' FileID.
    ''' </summary>
    Private _FileType As Byte
    ''' <summary>
    ''' Size in bytes, taken from the posted content length. An accepted upload never exceeds the
    ''' group's KB limit times 1024.
    ''' </summary>
    Private _FileSize As Integer
    Private _FileReadme As String
    Private _DownCount As Integer
    Private _ViewCount As Integer
    Private _DownUser As String
    ''' <summary>
    ''' The upload control writes 4 here for every new upload.
    ''' </summary>
    Private _FileFlag As Int16

    ''' <summary>
    ''' The upload control leaves this unset, so the record handed to ValviNixSaveUpLoad holds the
    ''' default DateTime value here.
    ''' </summary>
    Private _UpLoadTime As DateTime
    ''' <summary>
    ''' Set to the uploader's name on upload, so it starts out equal to UserName.
    ''' </summary>
    Private _ViewName As String
    Private _FileExt As String
#End Region

#Region "属性"
    ''#--------------------------------------------------------
    ''<summary>文件ID，自动编号，主键</summary>
    Public Property [FileID]() As Integer
        Get
            Return _FileID
        End Get
        Set(ByVal Value As Integer)
            _FileID = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>所关联的帖子ID</summary>
    Public Property [PostID]() As String
        Get
            Return _PostID
        End Get
        Set(ByVal Value As String)
            _PostID = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>文件所在的论坛ID</summary>
    Public Property [ForumID]() As Integer
        Get
            Return _ForumID
        End Get
        Set(ByVal Value As Integer)
            _ForumID = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>上传用户名</summary>
    Public Property [UserName]() As String
        Get
            Return _UserName
        End Get
        Set(ByVal Value As String)
            _UserName = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>文件名</summary>
    Public Property [FileName]() As String
        Get
            Return _FileName
        End Get
        Set(ByVal Value As String)
            _FileName = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>文件类型</summary>
    Public Property [FileType]() As Byte
        Get
            Return _FileType
        End Get
        Set(ByVal Value As Byte)
            _FileType = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>文件大小</summary>
    Public Property [FileSize]() As Integer
        Get
            Return _FileSize
        End Get
        Set(ByVal Value As Integer)
            _FileSize = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>文件介绍</summary>
    Public Property [FileReadme]() As String
        Get
            Return _FileReadme
        End Get
        Set(ByVal Value As String)
            _FileReadme = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>附件下载次数</summary>
    Public Property [DownCount]() As Integer
        Get
            Return _DownCount
        End Get
        Set(ByVal Value As Integer)
            _DownCount = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>图片浏览次数</summary>
    Public Property [ViewCount]() As Integer
        Get
            Return _ViewCount
        End Get
        Set(ByVal Value As Integer)
            _ViewCount = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>文件下载人员（用来暂存数据）</summary>
    Public Property [DownUser]() As String
        Get
            Return _DownUser
        End Get
        Set(ByVal Value As String)
            _DownUser = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>文件标志</summary>
    Public Property [FileFlag]() As Int16
        Get
            Return _FileFlag
        End Get
        Set(ByVal Value As Int16)
            _FileFlag = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>上传时间</summary>
    Public Property [UpLoadTime]() As DateTime
        Get
            Return _UpLoadTime
        End Get
        Set(ByVal Value As DateTime)
            _UpLoadTime = Value
        End Set
    End Property
    ''#--------------------------------------------------------
    ''<summary>显示名</summary>
    Public Property [ViewName]() As String
        Get
            Return _ViewName
        End Get
        Set(ByVal Value As String)
            _ViewName = Value
        End Set
    End Property

    ''#--------------------------------------------------------
    ''<summary>附件扩展名，不含“.”如 Jpg</summary>
    Public Property [FileExt]() As String
        Get
            Return _FileExt
        End Get
        Set(ByVal Value As String)
            _FileExt = Value
        End Set
    End Property
#End Region

End Class
End Namespace
