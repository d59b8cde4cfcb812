Namespace Decoders.Twitter
''' <summary>
'''     The Snowflake object represents a Twiter Snowflake ID
'''     The bits of a Twitter Snowflake ID are interpreted as follows:
'''     
'''     Milliseconds since Twitter Epoch: 41 bits
'''     Worker ID: 5 bits
'''     Data Center ID: 5 bits
'''     Sequence Number: 12 bits
''' </summary>
Public Class Snowflake
    Private _id As Long
    Private _isValid As Boolean = True
    Private _milliseconds As Long
    Private _timestamp As DateTime
    Private _dataCenterId As Integer
    Private _workerId As Integer
    Private _sequenceNumber As Integer

    Public Sub New(ByVal id As Long)
        Me.Initialize(id)
    End Sub

    Public ReadOnly Property Id() As Long
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property IsValid() As Boolean
        Get
            Return _isValid
        End Get
    End Property

    Public ReadOnly Property Milliseconds() As Long
        Get
            Return _milliseconds
        End Get
    End Property

    Public ReadOnly Property SequenceNumber() As Integer
        Get
            Return _sequenceNumber
        End Get
    End Property

    Public ReadOnly Property Timestamp() As DateTime
        Get
            Return _timestamp
        End Get
    End Property

    Public ReadOnly Property WorkerId() As Integer
        Get
            Return _workerId
        End Get
    End Property

    Public ReadOnly Property DataCenterId() As Integer
        Get
            Return _dataCenterId
        End Get
    End Property

    Private Sub Initialize(ByVal id As Long)
        Try
            Me._id = id
            ' Bit 63 is masked off, so milliseconds is never negative and has at most 41 bits. For
            ' example, id 4194304 (1 << 22) gives 1 millisecond and zero for every other field.
            Me._milliseconds = (id And 9223372036850581504) >> 22
            ' Bits 17 to 21 are read as the data center, bits 12 to 16 as the worker and the low
            ' 12 bits as the sequence.
            Me._dataCenterId = CInt((id And 4063232) >> 17)
            Me._workerId = CInt((id And 126976) >> 12)
            Me._sequenceNumber = CInt(id And 4095)
            Me._timestamp = ConvertTwitterTimeToDateTime(_milliseconds)
        Catch
            Me._isValid = False
        End Try
    End Sub

    ''' <summary>
    '''     Converts Twitter's timestamp has encoded within the Snowflake ID
    '''     to a DateTime value
    ''' </summary>
    Private Function ConvertTwitterTimeToDateTime(ByVal milliseconds As Long) As DateTime
        ' Adding the Twitter epoch offset turns the ID's milliseconds into Unix milliseconds.
        Return ValteRix.DateConverter.FromUnixMilliseconds(milliseconds + 1288834974657)
    End Function
End Class
End Namespace
