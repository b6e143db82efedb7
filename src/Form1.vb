Imports ehiProxy

''' <summary>
''' A form used as a command-line tool: its Load handler reads a verb and a recording id from the
''' command line, changes one flag on the matching recording schedule item, and closes the form
''' without waiting for user input.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Application.Run returns once Form1_Load has called Me.Close.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New Form1())
    End Sub

    ''' <summary>
    ''' Walks ResourceMgr, then RecordingDispatcher, then IRecordingML, then the schedule item
    ''' collection, and looks up the id there. If any step gives Nothing, the result stays Nothing,
    ''' which Form1_Load treats as "do nothing".
    ''' </summary>
    Function GetItem(ByVal id As Integer) As IRecordingScheduleItem
        GetItem = Nothing
        Dim resMgr As ResourceMgr
        resMgr = New ResourceMgr()
        If Not resMgr Is Nothing Then
            Dim recDispatcher As RecordingDispatcher
            ' recDispatcher is only checked after this call, so the call is relied on to fill it.
            resMgr.GetRecordingDispatcher(recDispatcher)
            If Not recDispatcher Is Nothing Then
                Dim recML As Object
                recDispatcher.GetRecordingML(recML, True)
                If Not recML Is Nothing Then
                    Dim iface As IRecordingML
                    ' CType throws an InvalidCastException here if recML does not implement
                    ' IRecordingML; it does not return Nothing.
                    iface = CType(recML, IRecordingML)
                    If Not iface Is Nothing Then
                        GetItem = iface.RecordingScheduleItems.ItemWithID(id)
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Converts the id text with CInt. Returns 0, which means no id, where CInt throws.
    ''' </summary>
    Function GetId(ByVal text As String) As Integer
        ' Setting the result to 0 first means both caught exceptions leave 0 as the result.
        GetId = 0
        Try
            GetId = CInt(text)
        Catch ex As InvalidCastException
        Catch ex As OverflowException
        End Try
    End Function

    ''' <summary>
    ''' The expected command line is "VERB id". HDTV, ATSC and DTV set the matching item flag to
    ''' True, and a leading "-" sets it to False. For example, "hdtv 42" splits to {"hdtv", "42"},
    ''' ToUpper matches "HDTV", and item 42 gets HDTV = True. An unknown verb, a missing id or an
    ''' unparsable id does nothing.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim item As ehiProxy.IRecordingScheduleItem
        If Command() <> "" Then
            ' The split is on single spaces, so "HDTV  42" (two spaces) gives an empty vParams(1)
            ' and nothing is changed. A leading space gives an empty vParams(0).
            Dim vParams() As String = Command.Split(New Char() {" "c})
            ' Split always returns at least one element, so vParams(0) exists even though `And`
            ' evaluates both sides.
            If vParams.Length > 0 And vParams(0).Length > 0 Then
                If vParams(0).ToUpper = "HDTV" Then
                    If vParams.Length > 1 Then
                        If vParams(1).Length > 0 Then
                            ' GetId gives 0 for non-numeric or out-of-range text. Fractions are
                            ' rounded, so "12.5" becomes 12.
                            Dim id As Integer = GetId(vParams(1))
                            ' An id of 0 is treated as no id, so an item whose ID is 0 cannot be
                            ' changed this way. Negative ids do reach GetItem.
                            If id <> 0 Then
                                item = GetItem(id)
                                If Not item Is Nothing Then
                                    item.HDTV = True
                                    ' ExpectedDeleteDate is assigned its own value right after the
                                    ' flag change. Every branch does this in the same order.
                                    item.ExpectedDeleteDate = item.ExpectedDeleteDate
                                End If
                            End If
                        End If
                    End If
                ElseIf vParams(0).ToUpper = "-HDTV" Then
                    If vParams.Length > 1 Then
                        If vParams(1).Length > 0 Then
                            Dim id As Integer = GetId(vParams(1))
                            If id <> 0 Then
                                item = GetItem(id)
                                If Not item Is Nothing Then
                                    item.HDTV = False
                                    item.ExpectedDeleteDate = item.ExpectedDeleteDate
                                End If
                            End If
                        End If
                    End If
                ElseIf vParams(0).ToUpper = "ATSC" Then
                    If vParams.Length > 1 Then
                        If vParams(1).Length > 0 Then
                            Dim id As Integer = GetId(vParams(1))
                            If id <> 0 Then
                                item = GetItem(id)
                                If Not item Is Nothing Then
                                    item.ATSCContent = True
                                    item.ExpectedDeleteDate = item.ExpectedDeleteDate
                                End If
                            End If
                        End If
                    End If
                ElseIf vParams(0).ToUpper = "-ATSC" Then
                    If vParams.Length > 1 Then
                        If vParams(1).Length > 0 Then
                            Dim id As Integer = GetId(vParams(1))
                            If id <> 0 Then
                                item = GetItem(id)
                                If Not item Is Nothing Then
                                    item.ATSCContent = False
                                    item.ExpectedDeleteDate = item.ExpectedDeleteDate
                                End If
                            End If
                        End If
                    End If
                ElseIf vParams(0).ToUpper = "DTV" Then
                    If vParams.Length > 1 Then
                        If vParams(1).Length > 0 Then
                            Dim id As Integer = GetId(vParams(1))
                            If id <> 0 Then
                                item = GetItem(id)
                                If Not item Is Nothing Then
                                    item.DTV = True
                                    item.ExpectedDeleteDate = item.ExpectedDeleteDate
                                End If
                            End If
                        End If
                    End If
                ElseIf vParams(0).ToUpper = "-DTV" Then
                    If vParams.Length > 1 Then
                        If vParams(1).Length > 0 Then
                            Dim id As Integer = GetId(vParams(1))
                            If id <> 0 Then
                                item = GetItem(id)
                                If Not item Is Nothing Then
                                    item.DTV = False
                                    item.ExpectedDeleteDate = item.ExpectedDeleteDate
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Close is reached on every path, including an empty command line, so the form never stays
        ' open.
        Me.Close()
    End Sub
End Class
