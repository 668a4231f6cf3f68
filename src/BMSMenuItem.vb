''' <summary>
''' Draws a menu entry itself so it can show an icon or banner beside its text. It carries the URL,
''' icon, banner and subscription flag that BMSContextMenu assigns. Every constructor turns on
''' OwnerDraw, so WinForms raises MeasureItem before DrawItem. MeasureItemHandler sizes the entry
''' through DoMeasure, and Draw paints the background, then a banner, an icon or a separator line,
''' then the text. In both handlers the entry text "-" marks a separator. Icons come from embedded
''' resources chosen by submenu, selection, subscription flag and default browser, unless the Icon
''' property supplies one.
''' </summary>
Public Class BMSMenuItem
    Inherits System.Windows.Forms.MenuItem

    Dim _MenuItems As New ArrayList
    ''' <summary>
    ''' System menu font, used only to measure text height for vertical centering in Draw; the text
    ''' itself is drawn in Arial.
    ''' </summary>
    Dim _Font As Font = SystemInformation.MenuFont
    Dim _TextColor As Color = SystemColors.MenuText

    ''' <summary>
    ''' Row height reported by MeasureItem for ordinary entries.
    ''' </summary>
    Private Const NORMALITEMHEIGHT As Integer = 20
    Private Const SEPITEMHEIGHT As Integer = 12
    ''' <summary>
    ''' Padding added to the measured text width.
    ''' </summary>
    Private Const EXTRAWIDTH As Integer = 10
    ''' <summary>
    ''' Edge length of drawn icons, and also the height of a drawn banner.
    ''' </summary>
    Private Const ICONSIZE16 As Integer = 16
    Private mSubscription As Boolean
    ''' <summary>
    ''' Scratch record filled on each call by Draw and MeasureItemHandler. As a Structure passed
    ''' ByVal to DoMeasure, that method works on a copy.
    ''' </summary>
    Private Structure LocalMenuItem
        Public MenuItemNumber As Integer
        Public MenuItem As MenuItem
        Public Icon As Icon
        Public Banner As Bitmap
        Public IconRectangle As Rectangle
        Public TextLeft As Integer
        Public TextTopPosition As Integer
        Public Font As Font
        Public TextColor As Color
        Public Height As Integer
        Public Width As Integer
        Public IsSeperator As Boolean
        Public FolderType As FolderType
    End Structure
    ''' <summary>
    ''' Address opened by BMSContextMenu.MenuItemClick when a bookmark entry is clicked.
    ''' </summary>
    Private mURL As String
    Public Property URL() As String
        Get
            Return mURL
        End Get
        Set(ByVal Value As String)
            mURL = Value
        End Set
    End Property
    ''' <summary>
    ''' When set, replaces the embedded icon that Draw would otherwise choose.
    ''' </summary>
    Private mIcon As Icon
    Public Property Icon() As Icon
        Get
            Return mIcon
        End Get
        Set(ByVal Value As Icon)
            mIcon = Value
        End Set
    End Property
    ''' <summary>
    ''' When set, Draw paints it at 79 by 16 pixels in place of the icon and the text.
    ''' </summary>
    Private mBanner As Bitmap = Nothing
    Public Property Banner() As Bitmap
        Get
            Return mBanner
        End Get
        Set(ByVal Value As Bitmap)
            mBanner = Value
        End Set

    End Property
    ''' <summary>
    ''' Used for bookmark entries, so the click handler is attached at creation.
    ''' </summary>
    Public Sub New(ByVal text As String, ByVal onClick As EventHandler)
        MyBase.New(text, onClick)
        Me.OwnerDraw = True
    End Sub
    ''' <summary>
    ''' Every constructor sets OwnerDraw; without it, MeasureItem and DrawItem are not raised and
    ''' the default rendering is used.
    ''' </summary>
    Public Sub New()
        Me.OwnerDraw = True
    End Sub
    ''' <summary>
    ''' Used for folders and separators, which have no click handler.
    ''' </summary>
    Public Sub New(ByVal text As String)
        MyBase.New(text)
        Me.OwnerDraw = True
    End Sub
    ''' <summary>
    ''' Makes Draw use the subscription folder icons for entries with a submenu, whatever the
    ''' default browser is.
    ''' </summary>
    Public Property IsSubscription() As Boolean
        Get
            Return mSubscription
        End Get
        Set(ByVal Value As Boolean)
            mSubscription = Value
        End Set
    End Property
    'Draw the item letting draw it myself
    Sub Draw(ByVal MenuItem As Object, ByVal e As DrawItemEventArgs) Handles Me.DrawItem
        ' Set when no text should follow: after a banner and after a separator line.
        Dim isBanner As Boolean
        Try
            Dim LI As New LocalMenuItem

            LI.MenuItem = CType(MenuItem, System.Windows.Forms.MenuItem)

            Dim TextPosX As Integer
            ' Text font, the same as the one MeasureItemHandler measures with; it is disposed at
            ' the end of the draw.
            Dim f As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)
            LI.Font = f

            ' The highlight colour is used only when the state equals exactly Selected plus
            ' NoAccelerator. A state with any other flag combination keeps the normal menu text
            ' colour.
            If (e.State = (DrawItemState.Selected Or DrawItemState.NoAccelerator)) Then
                LI.TextColor = SystemColors.HighlightText
            Else
                LI.TextColor = SystemColors.MenuText
            End If

            LI.TextTopPosition = LI.MenuItem.Index * NORMALITEMHEIGHT

            ' Text starts 18 pixels in, leaving room for the 16-pixel icon at the left edge plus a
            ' gap.
            TextPosX = e.Bounds.Left + 18
            LI.TextLeft = TextPosX
            Dim intItemHeight As Integer
            ' An entry whose text is exactly "-" is a separator and gets no icon.
            If String.Compare(LI.MenuItem.Text, "-") = 0 Then
                'set current height
                intItemHeight = SEPITEMHEIGHT
                LI.IsSeperator = True
                LI.Icon = Nothing
            Else
                'set current height
                intItemHeight = NORMALITEMHEIGHT
                LI.IsSeperator = False
                ' Entries with a submenu get an open folder icon while selected and a closed one
                ' otherwise. The resource set follows gintDefaultBrowser, and unknown values fall
                ' back to the IE-style folder icons.
                If LI.MenuItem.IsParent = True Then
                    If e.State = (DrawItemState.Selected Or DrawItemState.NoAccelerator) Then
                        If mSubscription = False Then
                            Select Case gintDefaultBrowser
                                Case BrowserType.IE
                                    LI.Icon = GetEmbeddedIcon("PriveTro.xp_open.ico")
                                Case BrowserType.Firefox
                                    LI.Icon = GetEmbeddedIcon("PriveTro.FF_Folder_Open.ico")
                                Case BrowserType.Netscape
                                    LI.Icon = GetEmbeddedIcon("PriveTro.NS_Folder_Open.ico")
                                Case BrowserType.Mozilla
                                    LI.Icon = GetEmbeddedIcon("PriveTro.MZ_Folder_Open.ico")
                                Case BrowserType.Opera
                                    LI.Icon = GetEmbeddedIcon("PriveTro.OP_Folder_Open.ico")
                                Case Else
                                    LI.Icon = GetEmbeddedIcon("PriveTro.xp_open.ico")
                            End Select
                        Else
                            ' Subscription folders use their own icons for every browser.
                            LI.Icon = GetEmbeddedIcon("PriveTro.SubOpen.ico")
                        End If
                    Else
                        If mSubscription = False Then
                            Select Case gintDefaultBrowser
                                Case BrowserType.IE
                                    LI.Icon = GetEmbeddedIcon("PriveTro.xp_closed.ico")
                                Case BrowserType.Firefox
                                    LI.Icon = GetEmbeddedIcon("PriveTro.FF_Folder_Closed.ico")
                                Case BrowserType.Netscape
                                    LI.Icon = GetEmbeddedIcon("PriveTro.NS_Folder_Closed.ico")
                                Case BrowserType.Mozilla
                                    LI.Icon = GetEmbeddedIcon("PriveTro.MZ_Folder_Closed.ico")
                                Case BrowserType.Opera
                                    LI.Icon = GetEmbeddedIcon("PriveTro.OP_Folder_Closed.ico")
                                Case Else
                                    LI.Icon = GetEmbeddedIcon("PriveTro.xp_closed.ico")
                            End Select
                        Else
                            LI.Icon = GetEmbeddedIcon("PriveTro.SubClosed.ico")
                        End If
                    End If
                Else
                    ' Entries without a submenu get a bookmark icon that does not depend on the
                    ' subscription flag; unknown browsers fall back to the generic webpage icon.
                    Select Case gintDefaultBrowser
                        Case BrowserType.IE
                            LI.Icon = GetEmbeddedIcon("PriveTro.IE_Bookmark.ico")
                        Case BrowserType.Firefox
                            LI.Icon = GetEmbeddedIcon("PriveTro.webpage.ico")
                        Case BrowserType.Netscape
                            LI.Icon = GetEmbeddedIcon("PriveTro.NS_Bookmark.ico")
                        Case BrowserType.Mozilla
                            LI.Icon = GetEmbeddedIcon("PriveTro.MZ_Bookmark.ico")
                        Case BrowserType.Opera
                            LI.Icon = GetEmbeddedIcon("PriveTro.OP_Bookmark.ico")
                        Case Else
                            LI.Icon = GetEmbeddedIcon("PriveTro.webpage.ico")
                    End Select
                End If
            End If
            'possibly display banner adv
            If mIcon Is Nothing = False Then
                ' An assigned icon takes precedence over the embedded one chosen above.
                LI.Icon = mIcon
            End If
            If mBanner Is Nothing = False Then
                LI.Banner = mBanner
            End If

            'Erase previous text item
            e.DrawBackground()

            Dim mItem As MenuItem = LI.MenuItem
            Dim g As Graphics = e.Graphics

            ' Height is measured with the system menu font, not the Arial text font, and it drives
            ' the vertical centering below.
            Dim fontsize As SizeF = e.Graphics.MeasureString(LI.MenuItem.Text, _Font)
            Dim intHeight As Integer = CType(fontsize.Height, Integer)

            'Draw the icon Rectangle
            If LI.Icon Is Nothing = False Then
                ' A banner is drawn only when an icon is also present, and the banner then takes
                ' the place of both icon and text.
                If LI.Banner Is Nothing = False Then
                    Dim rIcon As New Rectangle
                    'Icon size is 16 pixels. Rectangle starts at menu item's top + 2
                    'Because a menu item with a bitmap smaller than the item's height
                    'is not vert centered, this offset centers the image vert
                    rIcon.Height = ICONSIZE16
                    rIcon.Width = 79
                    ' Moving the image two pixels down centres a 16-pixel image in a 20-pixel row.
                    Dim mLoc As Point = New Point(e.Bounds.Left, e.Bounds.Top + 2)
                    rIcon.Location = mLoc
                    g.DrawImage(LI.Banner, rIcon)
                    isBanner = True
                Else
                    Dim rIcon As New Rectangle
                    'Icon size is 16 pixels. Rectangle starts at menu item's top + 2
                    'Because a menu item with a bitmap smaller than the item's height
                    'is not vert centered, this offset centers the image vert
                    rIcon.Height = ICONSIZE16
                    rIcon.Width = ICONSIZE16
                    Dim mLoc As Point = New Point(e.Bounds.Left, e.Bounds.Top + 2)
                    rIcon.Location = mLoc
                    ' A 16 by 16 copy of the icon is made for drawing and disposed right after.
                    Using objIcon As New Icon(LI.Icon, ICONSIZE16, ICONSIZE16)
                        g.DrawIcon(objIcon, rIcon)
                    End Using
                    isBanner = False
                End If
            Else
                If LI.IsSeperator = True Then
                    Using objPen As New Pen(Color.DarkGray, 1)
                        ' The line runs 3 pixels in from each side, 6 pixels down, which is the
                        ' middle of the 12-pixel separator row.
                        g.DrawLine(objPen, e.Bounds.Left + 3, e.Bounds.Top + 6, e.Bounds.Right - 3, e.Bounds.Top + 6)
                    End Using
                    isBanner = True
                End If
            End If
            ' Disabled entries draw no text at all, only their icon.
            If isBanner = False Then
                'Draw the string
                If LI.MenuItem.Enabled = True Then
                    ' Vertical centering example: a 20-pixel row with a 14-pixel text height puts
                    ' the text at top + 3.
                    Dim xy_PointF As New PointF(LI.TextLeft, e.Bounds.Top + ((e.Bounds.Height - fontsize.Height) / 2))
                    Using objBrush As New SolidBrush(LI.TextColor)
                        g.DrawString(LI.MenuItem.Text, LI.Font, objBrush, xy_PointF)
                    End Using
                End If
            End If
            ' Any drawing exception is rethrown to the caller.
            f.Dispose()
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs before drawing. It measures with the same 11-pixel Arial that Draw uses and lets
    ''' DoMeasure write the size into the event arguments.
    ''' </summary>
    Sub MeasureItemHandler(ByVal sender As Object, ByVal e As MeasureItemEventArgs) Handles Me.MeasureItem
        Dim LI As New LocalMenuItem
        Try
            LI.MenuItem = CType(sender, System.Windows.Forms.MenuItem)

            Dim f As New Font("Arial", 11, FontStyle.Regular, GraphicsUnit.Pixel)
            LI.Font = f

            DoMeasure(LI, e)
            f.Dispose()

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    'Sub the current size of the item in the menu by MenuItem
    'font and text size to compute the size of the string

    Private Sub DoMeasure(ByVal LI As LocalMenuItem, ByRef e As System.Windows.Forms.MeasureItemEventArgs)
        ' Only the event arguments carry the result back to WinForms.
        Try
            Dim fontsize As SizeF = e.Graphics.MeasureString(LI.MenuItem.Text, LI.Font)

            'Set the height of the MenuItem
            e.ItemWidth = CType(fontsize.Width + EXTRAWIDTH, System.Int32)

            ' Example: text measuring 100.4 pixels gives a width of 110, and the height is 12 for
            ' "-" or 20 for anything else.
            If LI.MenuItem.Text = "-" Then
                e.ItemHeight = SEPITEMHEIGHT
            Else
                e.ItemHeight = NORMALITEMHEIGHT
            End If
            ' These writes go to the local copy of LI and do not reach the caller.
            LI.Height = e.ItemHeight
            LI.Width = e.ItemWidth
        Catch ex As Exception
            Throw ex
        End Try
    End Sub

End Class
