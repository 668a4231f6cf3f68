''' <summary>
''' One bookmark or folder as every browser class and the master set hold it. The browser
''' bookmark classes inherit it; members are properties so late-bound callers find them.
''' </summary>
<Serializable()> Public Class BMSBookmark
    ''' <summary>
    ''' Every String field starts as Nothing, and each property below stores and returns its value
    ''' unchanged, Nothing and "" included, with no trimming or check.
    ''' </summary>
    Private mName As String
    Private mURL As String
    Private mPath As String
    Private mID As String
    Private mComment As String
    Private mIcon As String
    Private mLastVisit As String
    Private mLastModified As String
    Private mShortcutURL As String
    Private mFeedURL As String
    Private mCharSet As String
    Private mIsPersonalFolder As String
    Private mSortPosition As String
    Private mOnPersonalBar As String
    Private mPersonalBarPosition As String
    Private mImage As String
    'Kept as Date.ToBinary: Mono's SoapFormatter cannot read a DateTime back from the banks
    Private mCreated As Long
    ''' <summary>
    ''' Zero until set, so Accessed and Modified read as Date.MinValue on a bookmark whose browser
    ''' class never sets them.
    ''' </summary>
    Private mAccessed As Long
    Private mModified As Long

    ''' <summary>
    ''' Leaves every String property Nothing and every date at Date.FromBinary(0), which is
    ''' Date.MinValue with an unspecified Kind.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal Value As String)
            mName = Value
        End Set
    End Property
    Public Property URL() As String
        Get
            Return mURL
        End Get
        Set(ByVal Value As String)
            mURL = Value
        End Set
    End Property
    ''' <summary>
    ''' SyncWrite in modMain keys the master copy by this Path with a trailing "\" added, then Name,
    ''' then URL. For example, Path "\News", Name "BBC" and URL "u" give "\News\BBCu", so changing
    ''' any of the three moves the entry to a new key.
    ''' </summary>
    Public Property Path() As String
        Get
            Return mPath
        End Get
        Set(ByVal Value As String)
            mPath = Value
        End Set
    End Property
    Public Property ID() As String
        Get
            Return mID
        End Get
        Set(ByVal Value As String)
            mID = Value
        End Set
    End Property
    Public Property Comment() As String
        Get
            Return mComment
        End Get
        Set(ByVal Value As String)
            mComment = Value
        End Set
    End Property
    Public Property Icon() As String
        Get
            Return mIcon
        End Get
        Set(ByVal Value As String)
            mIcon = Value
        End Set
    End Property
    Public Property LastVisit() As String
        Get
            Return mLastVisit
        End Get
        Set(ByVal Value As String)
            mLastVisit = Value
        End Set
    End Property
    Public Property LastModified() As String
        Get
            Return mLastModified
        End Get
        Set(ByVal Value As String)
            mLastModified = Value
        End Set
    End Property
    Public Property ShortcutURL() As String
        Get
            Return mShortcutURL
        End Get
        Set(ByVal Value As String)
            mShortcutURL = Value
        End Set
    End Property
    Public Property FeedURL() As String
        Get
            Return mFeedURL
        End Get
        Set(ByVal Value As String)
            mFeedURL = Value
        End Set
    End Property
    Public Property CharSet() As String
        Get
            Return mCharSet
        End Get
        Set(ByVal Value As String)
            mCharSet = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept as text like OnPersonalBar. The property does no conversion, so callers get back
    ''' exactly the text a browser class set.
    ''' </summary>
    Public Property IsPersonalFolder() As String
        Get
            Return mIsPersonalFolder
        End Get
        Set(ByVal Value As String)
            mIsPersonalFolder = Value
        End Set
    End Property
    Public Property SortPosition() As String
        Get
            Return mSortPosition
        End Get
        Set(ByVal Value As String)
            mSortPosition = Value
        End Set
    End Property
    Public Property OnPersonalBar() As String
        Get
            Return mOnPersonalBar
        End Get
        Set(ByVal Value As String)
            mOnPersonalBar = Value
        End Set
    End Property
    Public Property PersonalBarPosition() As String
        Get
            Return mPersonalBarPosition
        End Get
        Set(ByVal Value As String)
            mPersonalBarPosition = Value
        End Set
    End Property
    Public Property Image() As String
        Get
            Return mImage
        End Get
        Set(ByVal Value As String)
            mImage = Value
        End Set
    End Property
    ''' <summary>
    ''' Date.FromBinary undoes ToBinary with the Kind kept. A Utc or Unspecified date returns the
    ''' same ticks, while a Local date is stored as its instant and read back in the current time
    ''' zone.
    ''' </summary>
    Public Property Created() As Date
        Get
            Return Date.FromBinary(mCreated)
        End Get
        Set(ByVal Value As Date)
            mCreated = Value.ToBinary()
        End Set
    End Property
    Public Property Accessed() As Date
        Get
            Return Date.FromBinary(mAccessed)
        End Get
        Set(ByVal Value As Date)
            mAccessed = Value.ToBinary()
        End Set
    End Property
    Public Property Modified() As Date
        Get
            Return Date.FromBinary(mModified)
        End Get
        Set(ByVal Value As Date)
            mModified = Value.ToBinary()
        End Set
    End Property

    ''' <summary>
    ''' An independent copy of the same class (FFBookmark stays FFBookmark).
    ''' </summary>
    Public Function DeepClone() As BMSBookmark
        ' MemberwiseClone copies every field of the runtime type. The fields here are Strings and
        ' Longs, so setting a property on the copy leaves the original as it was, while any
        ' reference-type field a subclass declares is shared by both.
        Return CType(Me.MemberwiseClone(), BMSBookmark)
    End Function
End Class
