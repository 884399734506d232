''' <summary>
''' Exception whose message and FriendlyErrorDescription both come from the one constructor text,
''' plus an optional numeric UploadFileErrorNumber that is 0 when omitted, since Nothing for a Long
''' is 0. The protected serialization constructor only restores the base Exception state, so after
''' deserialization the description is Nothing and the number is 0 unless they are set again through
''' the properties.
''' </summary>
<Serializable()> Public Class TransferFileException
    Inherits Exception

    Private mFriendlyErrorDescription As String
    Private mUploadFileErrorNumber As Long

    Public Sub New(ByVal frieldlyErrorDescription As String, Optional ByVal uploadFileErrorNumber As Long = Nothing)
        MyBase.New(frieldlyErrorDescription)
        FriendlyErrorDescription = frieldlyErrorDescription
        UploadFileErrorNumber = uploadFileErrorNumber
    End Sub

    Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, _
    ByVal context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

    Public Property FriendlyErrorDescription() As String
        Get
            Return mFriendlyErrorDescription
        End Get
        Set(ByVal value As String)
            mFriendlyErrorDescription = value
        End Set
    End Property

    Public Property UploadFileErrorNumber() As Long
        Get
            Return mUploadFileErrorNumber
        End Get
        Set(ByVal value As Long)
            mUploadFileErrorNumber = value
        End Set
    End Property

End Class
