' A tree node that is also a channel record, implementing IChannelInfo with private fields plus an
' auto-implemented Description. The shared factory CreateNodeFromDataRow pulls named string
' columns from a DataRow through CvdbReader.TryToGetStringValue. It returns a node whose label and
' Title both hold the channel title.
Imports FenviNor

Friend Class PodcastChannelNode
    Inherits System.Windows.Forms.TreeNode
    Implements IChannelInfo

    Private _ChannelID As Integer
    Private _ChannelTitle As String
    Private _ChannelURL As String
    Private _CopyrightNotice As String
    Public Property Description As String Implements IChannelInfo.Description
    Private _Publisher As String

    Public Property ID As Integer Implements IChannelInfo.ID
        Set(value As Integer)
            _ChannelID = value
        End Set
        Get
            Return _ChannelID
        End Get
    End Property

    Public Property Title As String Implements IChannelInfo.Title
        Set(value As String)
            _ChannelTitle = value
        End Set
        Get
            Return _ChannelTitle
        End Get
    End Property

    Public Property URL As String Implements IChannelInfo.URL
        Set(value As String)
            _ChannelURL = value
        End Set
        Get
            Return _ChannelURL
        End Get
    End Property

    Public Property CopyrightNotice As String Implements IChannelInfo.CopyrightNotice
        Set(value As String)
            _CopyrightNotice = value
        End Set
        Get
            Return _CopyrightNotice
        End Get
    End Property

    Public Property Publisher As String Implements IChannelInfo.Publisher
        Set(value As String)
            _Publisher = value
        End Set
        Get
            Return _Publisher
        End Get
    End Property

    ''' <summary>
    ''' No ID column is read, so the returned node's ID stays at the Integer default of 0 until the
    ''' caller sets it.
    ''' </summary>
    Public Shared Function CreateNodeFromDataRow(row As DataRow) As PodcastChannelNode

        Dim title As String = Nothing
        Dim url As String = Nothing
        Dim copyrightNotice As String = Nothing
        Dim description As String = Nothing
        Dim publisher As String = Nothing

        ' These column names are plain string literals and must match the names used by the row's
        ' table. A renamed column means that property is not filled from the row.
        CvdbReader.TryToGetStringValue(row, "Title", title)
        CvdbReader.TryToGetStringValue(row, "URL", url)
        CvdbReader.TryToGetStringValue(row, "CopyrightNotice", copyrightNotice)
        CvdbReader.TryToGetStringValue(row, "Description", description)
        CvdbReader.TryToGetStringValue(row, "Publisher", publisher)

        ' The same title value goes into both Text and Title, so the tree label matches the
        ' channel title at creation. Later changes to Title do not update Text.
        Return New PodcastChannelNode With {.Text = title,
                                            .Title = title,
                                            .URL = url,
                                            .CopyrightNotice = copyrightNotice,
                                            .Description = description,
                                            .Publisher = publisher}
    End Function

End Class
