Imports System.IO

''' <summary>
''' Besides the attribute, Serialize and DeSerialize keep their own byte layout. Both must change
''' together, field by field and in the same order.
''' </summary>
<Serializable()> Public Class QuavitoCcNavSelectItem

#Region " Private Properties & Functions"

    Private _Text As String = String.Empty
    Private _FctID As Integer = 0
    Private _ToolTip As String = String.Empty
    Private _MyRect As Rectangle
    Private _IsSelected As Boolean = False
    Private _IsFirst As Boolean = False
    Private _IsLast As Boolean = False
    Private _IsHooverd As Boolean = False, _IsVisible As Boolean = True, _IsEnabled As Boolean = True
    Private _index As Integer = -1
    Private _Image As Image
    Private _Icon As Icon

#End Region

#Region " internal properties & functions"

#Region "Constructors"

    ''' <summary>
    ''' Standard constructor: selectable items need a text an index ( in the collection and id)
    ''' </summary>
    Friend Sub New()
    End Sub

    ''' <summary>
    ''' Used for intial set up within program with a given function ID but no rectangle
    ''' </summary>
    Friend Sub New(ByVal xTxt As String, ByVal xFctId As Integer)
        ' Assigning through the properties applies their trimming.
        Text = xTxt : FctID = xFctId
    End Sub

    ''' <summary>
    ''' Sets full qualified else no sense in the tooltip setting.....
    ''' </summary>
    Friend Sub New(ByVal xTxt As String, ByVal xFctId As Integer, ByVal xToolTip As String)
        Text = xTxt : ToolTip = xToolTip : FctID = xFctId
    End Sub

    ''' <summary>
    ''' Used for initial set up with given render rect
    ''' </summary>
    Friend Sub New(ByVal Rect As Rectangle)
        MyRect = Rect
    End Sub

    ''' <summary>
    ''' Used for intial set up within program with a given function ID and given render rect
    ''' </summary>
    Friend Sub New(ByVal xTxt As String, ByVal xFctId As Integer, ByVal Rect As Rectangle)
        Text = xTxt : FctID = xFctId : MyRect = Rect
    End Sub

    ''' <summary>
    ''' Sets full qualified. The type safe way of using: can get the FctID from the selected item.
    ''' This new item state allows certain windows/items to receive a small tooltip explanation in
    ''' the SideBar.
    ''' </summary>
    Friend Sub New(ByVal xTxt As String, ByVal xFctId As Integer, ByVal xToolTip As String, ByVal Rect As Rectangle)
        Text = xTxt : ToolTip = xToolTip : FctID = xFctId : MyRect = Rect
    End Sub

#End Region

#End Region

#Region " Public Properties & Functions"
    ''' <summary>
    ''' Text we want to visualize
    ''' </summary>
    Public Property Text() As String
        Get
            Return _Text
        End Get
        Set(ByVal value As String)
            ' Prefixing String.Empty turns Nothing into an empty string before Trim, so Text is
            ' never Nothing.
            _Text = (String.Empty + value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Functional ID if set. Excluded special cases.
    ''' </summary>
    Public Property FctID() As Integer
        Get
            Return _FctID
        End Get
        Set(ByVal value As Integer)
            _FctID = value
        End Set
    End Property

    ''' <summary>
    ''' Functional additional explanation if set. Excluded special cases. 
    ''' This new state allows certain windows/items to receive a small tooltip explanation in the SideBar.
    ''' </summary>
    Public Property ToolTip() As String
        Get
            Return _ToolTip
        End Get
        Set(ByVal value As String)
            _ToolTip = (String.Empty + value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Hmm. Kind of an internal only so far.... selected state
    ''' </summary>
    Public Property IsSelected() As Boolean
        Get
            Return _IsSelected
        End Get
        Set(ByVal value As Boolean)
            _IsSelected = value
        End Set
    End Property

    ''' <summary>
    ''' Show or dont as desired. For instance we want to suppress some special
    ''' windows depending on a setting
    ''' </summary>
    Public Property IsVisble() As Boolean
        Get
            Return _IsVisible
        End Get
        Set(ByVal value As Boolean)
            _IsVisible = value
        End Set
    End Property


    ''' <summary>
    ''' Enabled or dont
    ''' </summary>
    Public Property IsEnabled() As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(ByVal value As Boolean)
            _IsEnabled = value
        End Set
    End Property

#End Region

#Region " Internal Properties & Functions"
    ''' <summary>
    ''' Kind of the most important value of those in here: the render rect
    ''' each item has. This links an item to a specific render rect. Assigning it
    ''' is the checked and save way of assigning it in a collection. This also allows
    ''' sequential breaks in the collection of visible rects i.e. we can have different
    ''' blocks of items visible.
    ''' </summary>
    Friend Property MyRect() As Rectangle
        Get
            Return _MyRect
        End Get
        Set(ByVal value As Rectangle)
            _MyRect = value
        End Set
    End Property

    ''' <summary>
    ''' Needed for the rendering input....
    ''' </summary>
    Friend Property IsFirst() As Boolean
        Get
            Return _IsFirst
        End Get
        Set(ByVal value As Boolean)
            _IsFirst = value
        End Set
    End Property

    ''' <summary>
    ''' Needed for the rendering input
    ''' </summary>
    Friend Property IsLast() As Boolean
        Get
            Return _IsLast
        End Get
        Set(ByVal value As Boolean)
            _IsLast = value
        End Set
    End Property

    Friend Property IsHoovered() As Boolean
        Get
            Return _IsHooverd
        End Get
        Set(ByVal value As Boolean)
            _IsHooverd = value
        End Set
    End Property


    Friend Property MyImage() As Image
        Get
            Return _Image
        End Get
        Set(ByVal value As Image)
            _Image = value
        End Set
    End Property


    Friend Property MyIcon() As Icon
        Get
            Return _Icon
        End Get
        Set(ByVal value As Icon)
            _Icon = value
        End Set
    End Property

    ''' <summary>
    ''' This will allow us to treat 2D collections of items
    ''' </summary>
    Friend Property Index() As Integer
        Get
            Return _index
        End Get
        Set(ByVal value As Integer)
            _index = value
        End Set
    End Property

    ''' <summary>
    ''' Makes a one to one copy of this item observing the
    ''' public settings. Returns nothing on failure
    ''' </summary>
    Public Function MyClone() As Weltenor.Common.Gui.QuavitoCcNavSelectItem
        'serialize ourselfs
        Try
            ' The copy goes through the byte layout, so it also carries the Friend state: rect,
            ' flags, index, image and icon. If Serialize fails it yields an empty array, and
            ' DeSerialize answers that with Nothing.
            Return DeSerialize(Serialize())

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Serializes myself for passing inside the data object
    ''' </summary>
    Public Function Serialize() As Byte()

        Try
            Using oMS As New MemoryStream
                Using oBW As New BinaryWriter(oMS)
                    ' BinaryWriter cannot write Nothing as a string, and the prefix guarantees a
                    ' value. Order: text, FctID, tooltip, rect X Y Width Height, six flags, index,
                    ' image block, icon block.
                    oBW.Write(String.Empty + _Text)
                    oBW.Write(_FctID)
                    oBW.Write(String.Empty + _ToolTip)
                    oBW.Write(_MyRect.X) : oBW.Write(_MyRect.Y) : oBW.Write(_MyRect.Width) : oBW.Write(_MyRect.Height)
                    oBW.Write(_IsSelected) : oBW.Write(_IsFirst) : oBW.Write(_IsLast)
                    oBW.Write(_IsHooverd) : oBW.Write(_IsVisible) : oBW.Write(_IsEnabled)
                    oBW.Write(_index)

                    Dim imgData As Byte() = Nothing
                    If _Image Is Nothing = False Then
                        Using oImgMS As New MemoryStream
                            ' Images are always stored as PNG, whatever their source format.
                            _Image.Save(oImgMS, Imaging.ImageFormat.Png)
                            imgData = oImgMS.ToArray
                        End Using
                    End If
                    WriteBlock(oBW, imgData)

                    Dim icoData As Byte() = Nothing
                    If _Icon Is Nothing = False Then
                        Using oIcoMS As New MemoryStream
                            _Icon.Save(oIcoMS)
                            icoData = oIcoMS.ToArray
                        End Using
                    End If
                    WriteBlock(oBW, icoData)

                    oBW.Flush()
                    Return oMS.ToArray
                End Using
            End Using

        Catch ex As Exception
            ' An empty array signals failure. DeSerialize returns Nothing for it.
            Return New Byte() {}
        End Try

    End Function

    ''' <summary>
    ''' Static: will return our itself given the right parameters
    ''' </summary>
    Public Shared Function DeSerialize(ByVal Data As Byte()) As Weltenor.Common.Gui.QuavitoCcNavSelectItem

        Try
            Using oMS As New MemoryStream(Data)
                oMS.Position = 0
                Using oBR As New BinaryReader(oMS)
                    Dim oItem As New QuavitoCcNavSelectItem
                    ' Fields are read in exactly the order Serialize writes them. Any mismatch
                    ' shifts every later value.
                    oItem._Text = oBR.ReadString()
                    oItem._FctID = oBR.ReadInt32()
                    oItem._ToolTip = oBR.ReadString()
                    oItem._MyRect = New Rectangle(oBR.ReadInt32(), oBR.ReadInt32(), oBR.ReadInt32(), oBR.ReadInt32())
                    oItem._IsSelected = oBR.ReadBoolean() : oItem._IsFirst = oBR.ReadBoolean() : oItem._IsLast = oBR.ReadBoolean()
                    oItem._IsHooverd = oBR.ReadBoolean() : oItem._IsVisible = oBR.ReadBoolean() : oItem._IsEnabled = oBR.ReadBoolean()
                    oItem._index = oBR.ReadInt32()

                    Dim imgData As Byte() = ReadBlock(oBR)
                    If imgData Is Nothing = False Then
                        Using oImgMS As New MemoryStream(imgData)
                            Using oImg As Image = Image.FromStream(oImgMS)
                                ' A copy is made because an image from Image.FromStream needs its
                                ' stream kept open, and this stream closes at the end of the
                                ' Using.
                                oItem._Image = New Bitmap(oImg)
                            End Using
                        End Using
                    End If

                    Dim icoData As Byte() = ReadBlock(oBR)
                    If icoData Is Nothing = False Then
                        Using oIcoMS As New MemoryStream(icoData)
                            oItem._Icon = New Icon(oIcoMS)
                        End Using
                    End If

                    Return oItem
                End Using
            End Using

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Writes a length prefixed block of bytes (-1 for none)
    ''' </summary>
    Private Shared Sub WriteBlock(ByVal oBW As BinaryWriter, ByVal Data As Byte())
        If Data Is Nothing Then
            ' -1 marks a missing block, so a missing image reads back as Nothing rather than as
            ' zero bytes.
            oBW.Write(-1)
        Else
            oBW.Write(Data.Length)
            oBW.Write(Data)
        End If
    End Sub

    ''' <summary>
    ''' Reads a length prefixed block of bytes, nothing if none or invalid
    ''' </summary>
    Private Shared Function ReadBlock(ByVal oBR As BinaryReader) As Byte()
        Dim iLen As Integer = oBR.ReadInt32()
        ' A length beyond the remaining bytes means corrupt data. Returning Nothing avoids the
        ' allocation and leaves the image or icon unset. Example: 100 bytes left and a length of
        ' 500 gives Nothing.
        If iLen < 0 OrElse iLen > oBR.BaseStream.Length - oBR.BaseStream.Position Then Return Nothing
        Return oBR.ReadBytes(iLen)
    End Function
#End Region

End Class
