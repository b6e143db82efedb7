' Stand-in for ehiProxy, the library of the recording host program, which cannot be had here.
' It holds only the members that hdproxy1 calls, and keeps the recording schedule in the XML
' file that the environment variable EHIPROXY_SCHEDULE names, in this form:
' <RecordingScheduleItems>
'   <Item ID="42" HDTV="false" ATSCContent="false" DTV="false" ExpectedDeleteDate="2027-01-31T20:00:00" />
' </RecordingScheduleItems>
' A value set on an item is written back to the file at once.

Public Class ResourceMgr
    Public Sub GetRecordingDispatcher(ByRef dispatcher As RecordingDispatcher)
        dispatcher = New RecordingDispatcher()
    End Sub
End Class

Public Class RecordingDispatcher
    Public Sub GetRecordingML(ByRef recordingML As Object, ByVal writable As Boolean)
        recordingML = New RecordingML(Environment.GetEnvironmentVariable("EHIPROXY_SCHEDULE"))
    End Sub
End Class

Public Interface IRecordingML
    ReadOnly Property RecordingScheduleItems() As RecordingScheduleItems
End Interface

Public Interface IRecordingScheduleItem
    Property HDTV() As Boolean
    Property ATSCContent() As Boolean
    Property DTV() As Boolean
    Property ExpectedDeleteDate() As Date
End Interface

Friend Class RecordingML
    Implements IRecordingML

    Private ReadOnly items As RecordingScheduleItems

    Public Sub New(ByVal path As String)
        items = New RecordingScheduleItems(path)
    End Sub

    Public ReadOnly Property RecordingScheduleItems() As RecordingScheduleItems Implements IRecordingML.RecordingScheduleItems
        Get
            Return items
        End Get
    End Property
End Class

Public Class RecordingScheduleItems
    Private ReadOnly path As String
    Private ReadOnly document As New XmlDocument()

    Friend Sub New(ByVal path As String)
        Me.path = path
        document.PreserveWhitespace = True
        document.Load(path)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the schedule has no item with that id.
    ''' </summary>
    Public Function ItemWithID(ByVal id As Integer) As IRecordingScheduleItem
        Dim element As XmlElement = document.DocumentElement.SelectSingleNode("Item[@ID='" & id & "']")
        If element Is Nothing Then
            Return Nothing
        End If
        Return New RecordingScheduleItem(element, path)
    End Function
End Class

Friend Class RecordingScheduleItem
    Implements IRecordingScheduleItem

    Private ReadOnly element As XmlElement
    Private ReadOnly path As String

    Public Sub New(ByVal element As XmlElement, ByVal path As String)
        Me.element = element
        Me.path = path
    End Sub

    Private Sub Save(ByVal name As String, ByVal value As String)
        element.SetAttribute(name, value)
        element.OwnerDocument.Save(path)
    End Sub

    Public Property HDTV() As Boolean Implements IRecordingScheduleItem.HDTV
        Get
            Return XmlConvert.ToBoolean(element.GetAttribute("HDTV"))
        End Get
        Set(ByVal value As Boolean)
            Save("HDTV", XmlConvert.ToString(value))
        End Set
    End Property

    Public Property ATSCContent() As Boolean Implements IRecordingScheduleItem.ATSCContent
        Get
            Return XmlConvert.ToBoolean(element.GetAttribute("ATSCContent"))
        End Get
        Set(ByVal value As Boolean)
            Save("ATSCContent", XmlConvert.ToString(value))
        End Set
    End Property

    Public Property DTV() As Boolean Implements IRecordingScheduleItem.DTV
        Get
            Return XmlConvert.ToBoolean(element.GetAttribute("DTV"))
        End Get
        Set(ByVal value As Boolean)
            Save("DTV", XmlConvert.ToString(value))
        End Set
    End Property

    Public Property ExpectedDeleteDate() As Date Implements IRecordingScheduleItem.ExpectedDeleteDate
        Get
            Return XmlConvert.ToDateTime(element.GetAttribute("ExpectedDeleteDate"), XmlDateTimeSerializationMode.RoundtripKind)
        End Get
        Set(ByVal value As Date)
            Save("ExpectedDeleteDate", XmlConvert.ToString(value, XmlDateTimeSerializationMode.RoundtripKind))
        End Set
    End Property
End Class
