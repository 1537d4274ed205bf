' Stand-in for the EDI library Edidev.FrameworkEDI, which can't be had here. It is written from the
' calls in src/vbNetBAPLIE/frmBaplie.vb and holds only the types and members that the form uses: it
' reads the message structures of a SEF file, reads an EDIFACT interchange and places each segment in
' that structure, and builds an interchange segment by segment and writes it out.

Public Enum DocumentCursorTypeConstants
    Cursor_ForwardOnly
    Cursor_ForwardWrite
End Enum

Public Enum SchemaTypeIDConstants
    Schema_Standard_Exchange_Format
End Enum

Public Enum DocumentPropertyIDConstants
    Property_DocumentBufferIO
End Enum

Public Enum DocumentOptionIDConstants
    OptDocument_ServiceSegment
End Enum

''' <summary>A segment reference, or with Children a segment group, of a message in the SEF.</summary>
Friend Class SefNode
    Public ID As String
    Public Max As Integer
    Public Position As Integer
    Public Area As Integer
    Public Children As List(Of SefNode)
End Class

Public Class ediSchemas
    ''' <summary>Each message's structure, by message type, from the .SETS section.</summary>
    Friend Messages As New Dictionary(Of String, SefNode)

    Public Property EnableStandardReference As Boolean = True

    Public Shared Sub [Set](ByRef target As ediSchemas, value As ediSchemas)
        target = value
    End Sub

    Friend Sub LoadSef(fileName As String)
        Dim inSets As Boolean = False
        For Each line In File.ReadAllLines(fileName)
            If line.StartsWith(".") Then
                inSets = line.Trim() = ".SETS"
            ElseIf inSets AndAlso line.Contains("=") Then
                Dim equals = line.IndexOf("="c)
                Messages(line.Substring(0, equals)) = ParseSet(line.Substring(equals + 1))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Reads [ID,requirement,max] references and {SGn:max ...} groups. Positions count 10, 20, 30 ...
    ''' over references and group openings alike; each '^' starts the next table (Area).
    ''' </summary>
    Private Shared Function ParseSet(text As String) As SefNode
        Dim message As New SefNode With {.ID = "", .Max = 1, .Children = New List(Of SefNode)}
        Dim open As New Stack(Of SefNode)
        open.Push(message)
        Dim position As Integer = 10
        Dim area As Integer = 0
        Dim i As Integer = 0
        Do While i < text.Length
            Select Case text(i)
                Case "^"c
                    area += 1
                Case "["c
                    Dim fields = text.Substring(i + 1, text.IndexOf("]"c, i) - i - 1).Split(","c)
                    open.Peek().Children.Add(New SefNode With {.ID = fields(0), .Max = If(fields.Length > 2, CInt(fields(2)), 1),
                                                               .Position = position, .Area = area})
                    position += 10
                Case "{"c
                    Dim head = text.Substring(i + 1, text.IndexOfAny({"["c, "{"c}, i + 1) - i - 1).Split(":"c)
                    Dim group As New SefNode With {.ID = head(0), .Max = If(head.Length > 1, CInt(head(1)), 1),
                                                   .Position = position, .Area = area, .Children = New List(Of SefNode)}
                    open.Peek().Children.Add(group)
                    open.Push(group)
                    position += 10
                Case "}"c
                    open.Pop()
            End Select
            i += 1
        Loop
        Return message
    End Function

    Public Sub Dispose()
    End Sub
End Class

Public Class ediDataSegment
    ''' <summary>The elements after the segment ID, each a list of its components.</summary>
    Friend Elements As New List(Of List(Of String))
    Friend NextSegment As ediDataSegment

    Public Property ID As String
    Public Property LoopID As String = ""
    Public Property Position As Integer
    Public Property Area As Integer

    Public Shared Sub [Set](ByRef target As ediDataSegment, value As ediDataSegment)
        target = value
    End Sub

    ''' <summary>Element and component count from 1; "" where the segment has no such value.</summary>
    Public Property DataElementValue(element As Integer, Optional component As Integer = 1) As String
        Get
            If element > Elements.Count OrElse component > Elements(element - 1).Count Then Return ""
            Return Elements(element - 1)(component - 1)
        End Get
        Set(value As String)
            Do While Elements.Count < element
                Elements.Add(New List(Of String))
            Loop
            Do While Elements(element - 1).Count < component
                Elements(element - 1).Add("")
            Loop
            Elements(element - 1)(component - 1) = value
        End Set
    End Property

    Public Function [Next]() As ediDataSegment
        Return NextSegment
    End Function

    ''' <summary>The segment as text, trailing empty elements and components left out.</summary>
    Friend Function ToEdi(document As ediDocument) As String
        Dim fields As New List(Of String) From {ID}
        For Each element In Elements
            fields.Add(String.Join(document.CompositeTerminator, WithoutTrailingEmpty(element.Select(AddressOf document.Release))))
        Next
        Return String.Join(document.ElementTerminator, WithoutTrailingEmpty(fields)) & document.SegmentTerminator
    End Function

    Private Shared Function WithoutTrailingEmpty(values As IEnumerable(Of String)) As List(Of String)
        Dim kept = values.ToList()
        Do While kept.Count > 0 AndAlso kept(kept.Count - 1) = ""
            kept.RemoveAt(kept.Count - 1)
        Loop
        Return kept
    End Function

    Public Sub Dispose()
    End Sub
End Class

Public Class ediTransactionSet
    Friend Header As New ediDataSegment With {.ID = "UNH"}
    Friend Segments As New List(Of ediDataSegment)

    Public Shared Sub [Set](ByRef target As ediTransactionSet, value As ediTransactionSet)
        target = value
    End Sub

    Public Function GetDataSegmentHeader() As ediDataSegment
        Return Header
    End Function

    ''' <summary>
    ''' Adds the segment that the path's last part names, as in "TDT\LOC(2)", after those made before.
    ''' </summary>
    Public Function CreateDataSegment(segmentPath As String) As ediDataSegment
        Dim segment As New ediDataSegment With {.ID = segmentPath.Split("\"c).Last().Split("("c)(0)}
        Segments.Add(segment)
        Return segment
    End Function

    Public Sub Dispose()
    End Sub
End Class

Public Class ediInterchange
    Friend Header As New ediDataSegment With {.ID = "UNB"}
    Friend TransactionSets As New List(Of ediTransactionSet)
    Friend Agency As String
    Friend Version As String

    Public Shared Sub [Set](ByRef target As ediInterchange, value As ediInterchange)
        target = value
    End Sub

    Public Function GetDataSegmentHeader() As ediDataSegment
        Return Header
    End Function

    ''' <summary>A new message whose UNH names its type, the version ("D" and "04B" of "D04B") and agency.</summary>
    Public Function CreateTransactionSet(messageType As String) As ediTransactionSet
        Dim message As New ediTransactionSet
        message.Header.DataElementValue(2, 1) = messageType
        message.Header.DataElementValue(2, 2) = Version.Substring(0, 1)
        message.Header.DataElementValue(2, 3) = Version.Substring(1)
        message.Header.DataElementValue(2, 4) = Agency
        TransactionSets.Add(message)
        Return message
    End Function

    Public Sub Dispose()
    End Sub
End Class

Public Class ediDocument
    ''' <summary>Where the last segment read stood: the open groups, from the message down.</summary>
    Private Class Frame
        Public Group As SefNode
        Public Index As Integer = -1
        Public Count As Integer
    End Class

    Private ReadOnly Schemas As New ediSchemas
    Private ReadOnly Properties As New Dictionary(Of DocumentPropertyIDConstants, Object)
    Private ReadOnly Options As New Dictionary(Of DocumentOptionIDConstants, Object)
    Private ReadOnly Interchanges As New List(Of ediInterchange)
    Private First As ediDataSegment

    Public Property CursorType As DocumentCursorTypeConstants
    Public Property SegmentTerminator As String = "'"
    Public Property ElementTerminator As String = "+"
    Public Property CompositeTerminator As String = ":"
    Public Property ReleaseIndicator As String = "?"

    Public Shared Sub [Set](ByRef target As ediDocument, value As ediDocument)
        target = value
    End Sub

    Public Property [Property](id As DocumentPropertyIDConstants) As Object
        Get
            Return If(Properties.ContainsKey(id), Properties(id), Nothing)
        End Get
        Set(value As Object)
            Properties(id) = value
        End Set
    End Property

    Public Property [Option](id As DocumentOptionIDConstants) As Object
        Get
            Return If(Options.ContainsKey(id), Options(id), Nothing)
        End Get
        Set(value As Object)
            Options(id) = value
        End Set
    End Property

    Public Function GetSchemas() As ediSchemas
        Return Schemas
    End Function

    Public Sub LoadSchema(fileName As String, schemaType As SchemaTypeIDConstants)
        Schemas.LoadSef(fileName)
    End Sub

    ''' <summary>
    ''' Reads the interchange with the document's terminators, or those of a UNA at its start. The
    ''' release indicator makes the next character plain data; line breaks between segments are skipped.
    ''' </summary>
    Public Sub LoadEdi(fileName As String)
        Dim text = File.ReadAllText(fileName)
        Dim segmentEnd = SegmentTerminator(0), elementEnd = ElementTerminator(0)
        Dim componentEnd = CompositeTerminator(0), release = ReleaseIndicator(0)
        Dim i As Integer = 0
        If text.StartsWith("UNA") AndAlso text.Length >= 9 Then
            componentEnd = text(3) : elementEnd = text(4) : release = text(6) : segmentEnd = text(8)
            i = 9
        End If
        Dim frames As New List(Of Frame)
        Dim last As ediDataSegment = Nothing
        Dim fields As New List(Of List(Of String)) From {New List(Of String)}
        Dim value As New System.Text.StringBuilder
        Do While i < text.Length
            Dim c = text(i)
            If c = release AndAlso i + 1 < text.Length Then
                i += 1
                value.Append(text(i))
            ElseIf c = componentEnd OrElse c = elementEnd OrElse c = segmentEnd Then
                fields(fields.Count - 1).Add(value.ToString())
                value.Clear()
                If c = elementEnd Then fields.Add(New List(Of String))
                If c = segmentEnd Then
                    Dim segment As New ediDataSegment With {.ID = fields(0)(0)}
                    segment.Elements.AddRange(fields.Skip(1))
                    Place(segment, frames)
                    If last Is Nothing Then First = segment Else last.NextSegment = segment
                    last = segment
                    fields = New List(Of List(Of String)) From {New List(Of String)}
                End If
            ElseIf (c = ControlChars.Cr OrElse c = ControlChars.Lf) AndAlso fields.Count = 1 AndAlso fields(0).Count = 0 AndAlso value.Length = 0 Then
                ' A line break between segments.
            Else
                value.Append(c)
            End If
            i += 1
        Loop
    End Sub

    ''' <summary>
    ''' Places the segment from where the last one stood: forward in the current group, where a segment
    ''' repeats up to its max and a group's first segment starts a new instance of it; else the group
    ''' closes and the search goes on in the group around it. UNH starts its message's structure.
    ''' </summary>
    Private Sub Place(segment As ediDataSegment, frames As List(Of Frame))
        Dim message As SefNode = Nothing
        If segment.ID = "UNH" Then
            frames.Clear()
            If Schemas.Messages.TryGetValue(segment.DataElementValue(2, 1), message) Then frames.Add(New Frame With {.Group = message})
        End If
        For level = frames.Count - 1 To 0 Step -1
            Dim frame = frames(level)
            For index = Math.Max(frame.Index, 0) To frame.Group.Children.Count - 1
                Dim node = frame.Group.Children(index)
                Dim reference = If(node.Children Is Nothing, node, node.Children(0))
                Dim count = If(index = frame.Index, frame.Count, 0)
                If reference.ID = segment.ID AndAlso count < node.Max Then
                    frames.RemoveRange(level + 1, frames.Count - level - 1)
                    frame.Index = index
                    frame.Count = count + 1
                    If node.Children IsNot Nothing Then frames.Add(New Frame With {.Group = node, .Index = 0, .Count = 1})
                    segment.LoopID = frames(frames.Count - 1).Group.ID
                    segment.Position = reference.Position
                    segment.Area = reference.Area
                    Return
                End If
            Next
        Next
    End Sub

    Public Function FirstDataSegment() As ediDataSegment
        Return First
    End Function

    Public Function CreateInterchange(agency As String, version As String) As ediInterchange
        Dim interchange As New ediInterchange With {.Agency = agency, .Version = version}
        Interchanges.Add(interchange)
        Return interchange
    End Function

    ''' <summary>
    ''' The interchanges as text: a UNA first when the service segment option is 1, then each message
    ''' followed by its UNT, and each interchange by its UNZ.
    ''' </summary>
    Public Function GetEdiString() As String
        Dim text As New System.Text.StringBuilder
        If CInt([Option](DocumentOptionIDConstants.OptDocument_ServiceSegment)) = 1 Then
            text.Append("UNA" & CompositeTerminator & ElementTerminator & "." & ReleaseIndicator & " " & SegmentTerminator)
        End If
        For Each interchange In Interchanges
            text.Append(interchange.Header.ToEdi(Me))
            For Each message In interchange.TransactionSets
                text.Append(message.Header.ToEdi(Me))
                For Each segment In message.Segments
                    text.Append(segment.ToEdi(Me))
                Next
                text.Append(Trailer("UNT", message.Segments.Count + 2, message.Header.DataElementValue(1)))
            Next
            text.Append(Trailer("UNZ", interchange.TransactionSets.Count, interchange.Header.DataElementValue(5)))
        Next
        Return text.ToString()
    End Function

    Private Function Trailer(id As String, count As Integer, reference As String) As String
        Dim segment As New ediDataSegment With {.ID = id}
        segment.DataElementValue(1) = CStr(count)
        segment.DataElementValue(2) = reference
        Return segment.ToEdi(Me)
    End Function

    ''' <summary>A terminator or release character in a value gets the release indicator before it.</summary>
    Friend Function Release(value As String) As String
        Dim released = SegmentTerminator(0) & ElementTerminator & CompositeTerminator & ReleaseIndicator
        Dim text As New System.Text.StringBuilder
        For Each c In value
            If released.Contains(c) Then
                text.Append(ReleaseIndicator)
            End If
            text.Append(c)
        Next
        Return text.ToString()
    End Function

    Public Sub Save(fileName As String)
        File.WriteAllText(fileName, GetEdiString())
    End Sub

    Public Sub Dispose()
    End Sub
End Class
