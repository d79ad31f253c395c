Imports DirectShowLib

''' <summary>
''' DirectShow graph helpers for the extract form's fallback path: list pins and filters in the
''' debug output, pick a source pin by major type, and connect two filters by pin name.
''' </summary>
Module DSUtil

    ''' <summary>
    ''' Collects every pin of the filter, one per Next call, in the order the enumerator gives them.
    ''' When the filter is Nothing or EnumPins returns a nonzero result, the list comes back empty,
    ''' so callers simply loop over nothing.
    ''' </summary>
    Private Function GetPins(ByVal filter As IBaseFilter) As List(Of IPin)
        Dim pins As New List(Of IPin)
        Dim pinEnum As IEnumPins = Nothing
        If filter Is Nothing OrElse filter.EnumPins(pinEnum) <> 0 Then Return pins
        Dim onePin(0) As IPin
        ' Next is asked for one pin into slot 0. It returns 0 while a pin came back and a nonzero
        ' value (S_FALSE at the end, or an error) otherwise. Each pin is added before the next
        ' call overwrites the shared slot.
        While pinEnum.Next(1, onePin, IntPtr.Zero) = 0
            pins.Add(onePin(0))
        End While
        Return pins
    End Function

    ''' <summary>
    ''' Prints the title, then one line per pin, such as "Video (Output)". Pins whose QueryPinInfo
    ''' fails are skipped without a line. A filter whose pins can't be listed prints only the title.
    ''' </summary>
    Public Sub DisplayPins(ByVal filter As IBaseFilter, ByVal title As String)
        Debug.Print(title)
        For Each pin In GetPins(filter)
            Dim info As New PinInfo
            If pin.QueryPinInfo(info) = 0 Then Debug.Print(info.name & " (" & info.dir.ToString & ")")
        Next
    End Sub

    ''' <summary>
    ''' Name of the first output pin that offers the given major type, or "" when none does.
    ''' </summary>
    Private Function FindOutputPin(ByVal filter As IBaseFilter, ByVal majorType As Guid) As String
        ' Pins are checked in enumeration order, and the first output pin with any media type of
        ' the wanted major type wins, even if a later pin matches too.
        For Each pin In GetPins(filter)
            Dim info As New PinInfo
            ' Input pins and pins whose info can't be read are passed over, as are pins whose
            ' media types can't be listed.
            If pin.QueryPinInfo(info) <> 0 OrElse info.dir <> PinDirection.Output Then Continue For
            Dim typeEnum As IEnumMediaTypes = Nothing
            If pin.EnumMediaTypes(typeEnum) <> 0 Then Continue For
            Dim oneType(0) As AMMediaType
            While typeEnum.Next(1, oneType, IntPtr.Zero) = 0
                If oneType(0).majorType = majorType Then Return info.name
            End While
        Next
        ' This is reached when no output pin matched, including when the filter is Nothing or its
        ' pins can't be listed.
        Return ""
    End Function

    ''' <summary>
    ''' Writes into pinName and leaves "" there when the filter has no video output pin. The audio
    ''' variant below works the same way.
    ''' </summary>
    Public Sub GetVideoPin(ByVal filter As IBaseFilter, ByRef pinName As String)
        pinName = FindOutputPin(filter, MediaType.Video)
    End Sub

    Public Sub GetAudioPin(ByVal filter As IBaseFilter, ByRef pinName As String)
        pinName = FindOutputPin(filter, MediaType.Audio)
    End Sub

    ''' <summary>
    ''' Both pins are looked up by their name, used as the FindPin id. The result is the first
    ''' nonzero result, from the output lookup, then the input lookup, then graph.Connect, or 0 when
    ''' the connection is made.
    ''' </summary>
    Public Function ConnectFilters(ByVal graph As IGraphBuilder, ByVal fromFilter As IBaseFilter, ByVal fromPinName As String, ByVal toFilter As IBaseFilter, ByVal toPinName As String) As Integer
        Dim pinOut As IPin = Nothing
        Dim pinIn As IPin = Nothing
        Dim hr As Integer = fromFilter.FindPin(fromPinName, pinOut)
        If hr <> 0 Then Return hr
        hr = toFilter.FindPin(toPinName, pinIn)
        If hr <> 0 Then Return hr
        Return graph.Connect(pinOut, pinIn)
    End Function

    ''' <summary>
    ''' Prints the title and then each filter's name. If the filters can't be listed, only the title
    ''' appears, and a filter whose info can't be read is skipped.
    ''' </summary>
    Public Sub DisplayGraphFilters(ByVal graph As IGraphBuilder, ByVal title As String)
        Debug.Print(title)
        Dim filterEnum As IEnumFilters = Nothing
        If graph.EnumFilters(filterEnum) <> 0 Then Exit Sub
        Dim oneFilter(0) As IBaseFilter
        While filterEnum.Next(1, oneFilter, IntPtr.Zero) = 0
            Dim info As New FilterInfo
            If oneFilter(0).QueryFilterInfo(info) = 0 Then Debug.Print(info.achName)
        End While
    End Sub

End Module
