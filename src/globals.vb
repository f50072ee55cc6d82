Module globals
    ' One row of the channel list, as internettv_Load reads it from freeiptv.csv.
    Public Structure Channel
        Public id As Integer
        Public channelname As String
        Public medialink As String
        Public url As String
        Public bitrate As String
        Public longname As String
        Public type As String
        Public category As String
        Public subcategory As String
        Public length As String
        Public stars As String
        Public rated As String
        Public dateadded As String
        Public dateupdated As String
        Public login As String
        Public password As String
        Public description As String
    End Structure

    ' The type of channel this player lists.
    Public theType As String
    ' The number of non-blank lines read from the channel list.
    Public maxchannels As Integer
    ' The channels, indexed by their id.
    Public ChannelArray(Short.MaxValue) As Channel
End Module
