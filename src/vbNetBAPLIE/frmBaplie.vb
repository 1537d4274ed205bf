' Reads and writes UN/EDIFACT BAPLIE messages with the FrameworkEDI library, driven from two
' buttons on this form. The Load handler derives FilePath, the shared root under which both
' buttons find their files, so it has to run before either click does anything useful. Translating
' loads the SEF schema and an input interchange, walks its segments forward from the first, and
' dispatches on loop ID, then segment ID, then sometimes a qualifier, to list selected values in
' ListBox1. Generating builds one interchange, message and set of segments top to bottom from the
' same schema, saves it under OUTPUT and shows the text, writing the same qualifiers the
' translator knows how to list.
Imports System.IO
Imports Edidev.FrameworkEDI

Public Class frmBaplie
    ''' <summary>
    ''' Root folder ending in FILES\, set by frmBaplie_Load. Until then it is empty and Path.Combine
    ''' below yields paths relative to the current working directory, so both buttons depend on the
    ''' form having loaded first.
    ''' </summary>
    Private FilePath As String = String.Empty

    ''' <summary>
    ''' Parses the sample BAPLIE file against its SEF schema and lists chosen fields. Each segment
    ''' is classified first by LoopID, then by segment ID, and in some cases by a qualifier. A field
    ''' is listed only when every level matches; unknown loops, segments and qualifiers fall through
    ''' without output. The document and schemas are released after the Done message.
    ''' </summary>
    Private Sub btnTranslate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTranslate.Click
        Dim oDoc As ediDocument = Nothing
        Dim oSchemas As ediSchemas = Nothing
        Dim oSegment As ediDataSegment = Nothing
        Dim sSegmentId As String
        Dim sLoopId As String
        Dim lArea As Integer
        Dim sRef As String
        ' Holds the qualifier of the current segment for the nested Selects; it is overwritten by
        ' each segment that has one.
        Dim sQualifier As String

        ' With FilePath set to C:\work\vbNetBAPLIE\FILES\, this becomes
        ' C:\work\vbNetBAPLIE\FILES\EDI\edi_baplie.edi. The schema on the next line comes from the
        ' sibling SEF folder.
        Dim BaplieEdidata As String = Path.Combine(FilePath, "EDI", "edi_baplie.edi")
        Dim BaplieSef As String = Path.Combine(FilePath, "SEF", "baplie_d04b.EVAL0.SEF")

        ' Set assigns the library object into the local. The schemas object is obtained from this
        ' document and is disposed before it at the end.
        ediDocument.Set(oDoc, New ediDocument)
        ediSchemas.Set(oSchemas, oDoc.GetSchemas())
        ' Turned off before loading, so the structure used here is the one LoadSchema reads from
        ' BaplieSef.
        oSchemas.EnableStandardReference = False

        'Load BAPLIE message
        With oDoc
            ' Forward-only reading fits the single pass below, which starts at FirstDataSegment
            ' and only ever moves on by Next.
            .CursorType = DocumentCursorTypeConstants.Cursor_ForwardOnly
            'Load BAPLIE SEF
            .SegmentTerminator = "'"
            .ElementTerminator = "+"
            .CompositeTerminator = ":"
            .ReleaseIndicator = "?"
            ' The schema must be loaded before LoadEdi, because the LoopID, Position and element
            ' indexes used below are resolved against it.
            .LoadSchema(BaplieSef, SchemaTypeIDConstants.Schema_Standard_Exchange_Format)
            .LoadEdi(BaplieEdidata)
            ' FirstDataSegment is Nothing for a file with no segments; the loop is then skipped
            ' and only Done is shown.
            ediDataSegment.Set(oSegment, .FirstDataSegment)

            ' Every pass ends by moving to oSegment.Next, and the walk stops when Next returns
            ' Nothing after the last segment.
            Do While Not oSegment Is Nothing
                sSegmentId = oSegment.ID
                sLoopId = oSegment.LoopID
                lArea = oSegment.Area
                ' Loop IDs are matched as exact strings. A segment whose LoopID is neither empty
                ' nor one of SG1 to SG7 is passed over.
                Select Case sLoopId
                    ' An empty LoopID means the segment sits outside any group: the interchange
                    ' and message headers, and the BGM and DTM that open the message. Other IDs at
                    ' this level produce no output.
                    Case ""
                        Select Case sSegmentId
                            ' DataElementValue(n, m) reads component m of element n, both counted
                            ' from 1, while DataElementValue(n) reads a simple element. For a UNB
                            ' like the one btnGenerate writes, this lists Syntax Id: UNOA, Syntax
                            ' version number: 2, Interchange sender id: SENDER ID, Recipient id:
                            ' RECEIVER ID and Interchange control reference: 000023.
                            Case "UNB"
                                ListBox1.Items.Add("Syntax Id: " & oSegment.DataElementValue(1, 1))
                                ListBox1.Items.Add("Syntax version number: " & oSegment.DataElementValue(1, 2))
                                ListBox1.Items.Add("Interchange sender id: " & oSegment.DataElementValue(2, 1))
                                sRef = oSegment.DataElementValue(2, 2)
                                sRef = oSegment.DataElementValue(2, 3)
                                ListBox1.Items.Add("Recipient id: " & oSegment.DataElementValue(3, 1))
                                sRef = oSegment.DataElementValue(3, 2)
                                sRef = oSegment.DataElementValue(3, 3)
                                sRef = oSegment.DataElementValue(4, 1)
                                sRef = oSegment.DataElementValue(4, 2)
                                ListBox1.Items.Add("Interchange control reference: " & oSegment.DataElementValue(5))
                            ' For the UNH that btnGenerate writes, composite 2 holds
                            ' BAPLIE:D:04B:UN, so components 2 to 4 list D, 04B and UN.
                            Case "UNH"
                                sRef = oSegment.DataElementValue(1)
                                sRef = oSegment.DataElementValue(2, 1)
                                ListBox1.Items.Add("Message version number: " & oSegment.DataElementValue(2, 2))
                                ListBox1.Items.Add("Message release number: " & oSegment.DataElementValue(2, 3))
                                ListBox1.Items.Add("Controlling agency: " & oSegment.DataElementValue(2, 4))
                                sRef = oSegment.DataElementValue(2, 5)
                                sRef = oSegment.DataElementValue(2, 6)
                                sRef = oSegment.DataElementValue(2, 7)
                            Case "BGM"
                                sRef = oSegment.DataElementValue(1, 1)
                                sRef = oSegment.DataElementValue(1, 2)
                                sRef = oSegment.DataElementValue(1, 3)
                                sRef = oSegment.DataElementValue(1, 4)
                                ' Only component 1 of element 2 is listed; btnGenerate puts 2343
                                ' there.
                                ListBox1.Items.Add("Document/message number: " & oSegment.DataElementValue(2, 1))
                                sRef = oSegment.DataElementValue(2, 2)
                                sRef = oSegment.DataElementValue(2, 3)
                                sRef = oSegment.DataElementValue(3)
                                sRef = oSegment.DataElementValue(4)
                            Case "DTM"
                                ' The qualifier in component 1 sets the meaning of the date in
                                ' component 2. Only 137 is listed at header level, so a header DTM
                                ' with any other qualifier is passed over. With the generator's
                                ' values this shows Document date: 0910301200.
                                sQualifier = oSegment.DataElementValue(1, 1)
                                Select Case sQualifier
                                    Case "137"
                                        ListBox1.Items.Add("Document date: " & oSegment.DataElementValue(1, 2))
                                        sRef = oSegment.DataElementValue(1, 3)
                                End Select
                        End Select
                        'LOOP 1
                    Case "SG1"
                        Select Case sSegmentId
                            Case "RFF"
                                sRef = oSegment.DataElementValue(1, 1)
                                sRef = oSegment.DataElementValue(1, 2)
                                sRef = oSegment.DataElementValue(1, 3)
                                sRef = oSegment.DataElementValue(1, 4)
                                sRef = oSegment.DataElementValue(1, 5)
                            Case "DTM"
                                sRef = oSegment.DataElementValue(1, 1)
                                sRef = oSegment.DataElementValue(1, 2)
                                sRef = oSegment.DataElementValue(1, 3)
                        End Select
                        'LOOP 2 - 3
                    Case "SG2", "SG3"
                        ' SG2 and SG3 share one branch because NAD, CTA and COM are told apart by
                        ' segment ID alone. btnGenerate writes NAD under the NAD path and CTA and
                        ' COM under NAD\CTA.
                        Select Case sSegmentId
                            'LOOP 2
                            Case "NAD"
                                sRef = oSegment.DataElementValue(1)
                                sRef = oSegment.DataElementValue(2, 1)
                                sRef = oSegment.DataElementValue(2, 2)
                                sRef = oSegment.DataElementValue(2, 3)
                                sRef = oSegment.DataElementValue(3, 1)
                                sRef = oSegment.DataElementValue(3, 2)
                                sRef = oSegment.DataElementValue(3, 3)
                                sRef = oSegment.DataElementValue(3, 4)
                                sRef = oSegment.DataElementValue(3, 5)
                                sRef = oSegment.DataElementValue(4, 1)
                                sRef = oSegment.DataElementValue(4, 2)
                                sRef = oSegment.DataElementValue(4, 3)
                                sRef = oSegment.DataElementValue(4, 4)
                                sRef = oSegment.DataElementValue(4, 5)
                                sRef = oSegment.DataElementValue(4, 6)
                                sRef = oSegment.DataElementValue(5, 1)
                                sRef = oSegment.DataElementValue(5, 2)
                                sRef = oSegment.DataElementValue(5, 3)
                                sRef = oSegment.DataElementValue(5, 4)
                                sRef = oSegment.DataElementValue(6)
                                sRef = oSegment.DataElementValue(7, 1)
                                sRef = oSegment.DataElementValue(7, 2)
                                sRef = oSegment.DataElementValue(7, 3)
                                sRef = oSegment.DataElementValue(7, 4)
                                sRef = oSegment.DataElementValue(8)
                                sRef = oSegment.DataElementValue(9)
                            Case "CTA"
                                sRef = oSegment.DataElementValue(1)
                                sRef = oSegment.DataElementValue(2, 1)
                                sRef = oSegment.DataElementValue(2, 2)
                            Case "COM"
                                sRef = oSegment.DataElementValue(1, 1)
                                sRef = oSegment.DataElementValue(1, 2)
                        End Select
                        'LOOP 4
                    Case "SG4"
                        ' Opens the transport group. For the generator's TDT this lists Transport
                        ' stage qualifier: 20, Conveyance reference number: RFN234, and Type of
                        ' means of transport: MEAN TRANS from component 4 of element 4.
                        Select Case sSegmentId
                            Case "TDT"
                                ListBox1.Items.Add("Transport stage qualifier: " & oSegment.DataElementValue(1))
                                ListBox1.Items.Add("Conveyance reference number: " & oSegment.DataElementValue(2))
                                sRef = oSegment.DataElementValue(3, 1)
                                sRef = oSegment.DataElementValue(3, 2)
                                sRef = oSegment.DataElementValue(4, 1)
                                sRef = oSegment.DataElementValue(4, 2)
                                sRef = oSegment.DataElementValue(4, 3)
                                ListBox1.Items.Add("Type of means of transport: " & oSegment.DataElementValue(4, 4))
                                sRef = oSegment.DataElementValue(5, 1)
                                sRef = oSegment.DataElementValue(5, 2)
                                sRef = oSegment.DataElementValue(5, 3)
                                sRef = oSegment.DataElementValue(5, 4)
                                sRef = oSegment.DataElementValue(6)
                                sRef = oSegment.DataElementValue(7, 1)
                                sRef = oSegment.DataElementValue(7, 2)
                                sRef = oSegment.DataElementValue(7, 3)
                                sRef = oSegment.DataElementValue(8, 1)
                                sRef = oSegment.DataElementValue(8, 2)
                                sRef = oSegment.DataElementValue(8, 3)
                                sRef = oSegment.DataElementValue(8, 4)
                                sRef = oSegment.DataElementValue(8, 5)
                                sRef = oSegment.DataElementValue(9)
                            Case "LOC"
                                ' Here the qualifier is simple element 1, unlike DTM, whose
                                ' qualifier is component 1 of a composite. Qualifier 5 lists the
                                ' departure place and 61 the next port of call, matching the two
                                ' LOC segments btnGenerate writes under TDT.
                                sQualifier = oSegment.DataElementValue(1)
                                Select Case sQualifier
                                    Case "5"
                                        ListBox1.Items.Add("Place of departure: " & oSegment.DataElementValue(2, 1))
                                        sRef = oSegment.DataElementValue(2, 2)
                                        sRef = oSegment.DataElementValue(2, 3)
                                        sRef = oSegment.DataElementValue(2, 4)
                                        sRef = oSegment.DataElementValue(3, 1)
                                        sRef = oSegment.DataElementValue(3, 2)
                                        sRef = oSegment.DataElementValue(3, 3)
                                        sRef = oSegment.DataElementValue(3, 4)
                                        sRef = oSegment.DataElementValue(4, 1)
                                        sRef = oSegment.DataElementValue(4, 2)
                                        sRef = oSegment.DataElementValue(4, 3)
                                        sRef = oSegment.DataElementValue(4, 4)
                                        sRef = oSegment.DataElementValue(5)
                                    Case "61"
                                        ListBox1.Items.Add("Next port of call: " & oSegment.DataElementValue(2, 1))
                                        sRef = oSegment.DataElementValue(2, 1)
                                        sRef = oSegment.DataElementValue(2, 2)
                                        sRef = oSegment.DataElementValue(2, 3)
                                        sRef = oSegment.DataElementValue(2, 4)
                                        sRef = oSegment.DataElementValue(3, 1)
                                        sRef = oSegment.DataElementValue(3, 2)
                                        sRef = oSegment.DataElementValue(3, 3)
                                        sRef = oSegment.DataElementValue(3, 4)
                                        sRef = oSegment.DataElementValue(4, 1)
                                        sRef = oSegment.DataElementValue(4, 2)
                                        sRef = oSegment.DataElementValue(4, 3)
                                        sRef = oSegment.DataElementValue(4, 4)
                                        sRef = oSegment.DataElementValue(5)
                                End Select
                            Case "DTM"
                                ' Three date qualifiers are listed, each reading its date from
                                ' component 2: 178, 133 and 132, the same three btnGenerate writes
                                ' as TDT\DTM, DTM(2) and DTM(3). The generated 133 entry would
                                ' show Departure date estimate: 0910011230.
                                sQualifier = oSegment.DataElementValue(1, 1)
                                Select Case sQualifier
                                    Case "178"
                                        ListBox1.Items.Add("Arrival date actual: " & oSegment.DataElementValue(1, 2))
                                        sRef = oSegment.DataElementValue(1, 3)
                                    Case "133"
                                        ListBox1.Items.Add("Departure date estimate: " & oSegment.DataElementValue(1, 2))
                                        sRef = oSegment.DataElementValue(1, 3)
                                    Case "132"
                                        ListBox1.Items.Add("Arrival date estimate: " & oSegment.DataElementValue(1, 2))
                                        sRef = oSegment.DataElementValue(1, 3)
                                End Select
                            Case "RFF"
                                sRef = oSegment.DataElementValue(1, 1)
                                ' Component 2 of any RFF in this group is listed whatever its
                                ' qualifier; the generator's VON reference would show Reference
                                ' number: VOYAGENUMBER.
                                ListBox1.Items.Add("Reference number: " & oSegment.DataElementValue(1, 2))
                                sRef = oSegment.DataElementValue(1, 3)
                                sRef = oSegment.DataElementValue(1, 4)
                                sRef = oSegment.DataElementValue(1, 5)
                            Case "FTX"
                                sRef = oSegment.DataElementValue(1)
                                sRef = oSegment.DataElementValue(2)
                                sRef = oSegment.DataElementValue(3, 1)
                                sRef = oSegment.DataElementValue(3, 2)
                                sRef = oSegment.DataElementValue(3, 3)
                                sRef = oSegment.DataElementValue(4, 1)
                                sRef = oSegment.DataElementValue(4, 2)
                                sRef = oSegment.DataElementValue(4, 3)
                                sRef = oSegment.DataElementValue(4, 4)
                                sRef = oSegment.DataElementValue(4, 5)
                                sRef = oSegment.DataElementValue(5)
                                sRef = oSegment.DataElementValue(6)
                        End Select
                        'LOOP 5 -  7
                    Case "SG5", "SG6", "SG7"
                        ' The outer Select already grouped SG5 to SG7, so this inner Select on the
                        ' same LoopID splits them again. Adding or renaming a loop has to be done
                        ' at both levels.
                        Select Case sLoopId
                            Case "SG5"
                                Select Case sSegmentId
                                    Case "LOC"
                                        ' Two LOC definitions in SG5 are told apart by the
                                        ' segment's Position value, not by ID or qualifier. Only
                                        ' positions 190 and 270 are handled; a LOC at any other
                                        ' position adds nothing.
                                        Select Case oSegment.Position
                                            Case 190
                                                sRef = oSegment.DataElementValue(1)
                                                ' At position 190 the location id is listed whatever
                                                ' qualifier element 1 holds.
                                                ListBox1.Items.Add("Place/location id: " & oSegment.DataElementValue(2, 1))
                                                sRef = oSegment.DataElementValue(2, 2)
                                                sRef = oSegment.DataElementValue(2, 3)
                                            Case 270
                                                ' At position 270 the qualifier picks the label. 6,
                                                ' 12 and 83 match the LOC segments btnGenerate
                                                ' writes with WARDBED, PORTOFDISCHARGE and
                                                ' PLACEOFDELIVERY; other qualifiers are ignored.
                                                sQualifier = oSegment.DataElementValue(1)
                                                Select Case sQualifier
                                                    Case "6"
                                                        ListBox1.Items.Add("Ward bed: " & oSegment.DataElementValue(2, 1))
                                                    Case "12"
                                                        ListBox1.Items.Add("Port of discharge: " & oSegment.DataElementValue(2, 1))
                                                    Case "83"
                                                        ListBox1.Items.Add("Place of delivery: " & oSegment.DataElementValue(2, 1))
                                                End Select
                                        End Select
                                    Case "GID"
                                        sRef = oSegment.DataElementValue(1)
                                        sRef = oSegment.DataElementValue(2, 1)
                                        sRef = oSegment.DataElementValue(2, 2)
                                        sRef = oSegment.DataElementValue(2, 3)
                                        sRef = oSegment.DataElementValue(2, 4)
                                        sRef = oSegment.DataElementValue(2, 5)
                                        sRef = oSegment.DataElementValue(2, 6)
                                        sRef = oSegment.DataElementValue(3, 1)
                                        sRef = oSegment.DataElementValue(3, 2)
                                        sRef = oSegment.DataElementValue(3, 3)
                                        sRef = oSegment.DataElementValue(3, 4)
                                        sRef = oSegment.DataElementValue(3, 5)
                                        sRef = oSegment.DataElementValue(3, 6)
                                        sRef = oSegment.DataElementValue(4, 1)
                                        sRef = oSegment.DataElementValue(4, 2)
                                        sRef = oSegment.DataElementValue(4, 3)
                                        sRef = oSegment.DataElementValue(4, 4)
                                        sRef = oSegment.DataElementValue(4, 5)
                                        sRef = oSegment.DataElementValue(4, 6)
                                        sRef = oSegment.DataElementValue(5, 1)
                                        sRef = oSegment.DataElementValue(5, 2)
                                        sRef = oSegment.DataElementValue(5, 3)
                                        sRef = oSegment.DataElementValue(5, 4)
                                        sRef = oSegment.DataElementValue(5, 5)
                                        sRef = oSegment.DataElementValue(5, 6)
                                        sRef = oSegment.DataElementValue(6, 1)
                                        sRef = oSegment.DataElementValue(6, 2)
                                        sRef = oSegment.DataElementValue(6, 3)
                                        sRef = oSegment.DataElementValue(6, 4)
                                        sRef = oSegment.DataElementValue(6, 5)
                                        sRef = oSegment.DataElementValue(6, 6)
                                    Case "GDS"
                                        sRef = oSegment.DataElementValue(1, 1)
                                        sRef = oSegment.DataElementValue(1, 2)
                                        sRef = oSegment.DataElementValue(1, 3)
                                    Case "FTX"
                                        sRef = oSegment.DataElementValue(1)
                                        sRef = oSegment.DataElementValue(2)
                                        sRef = oSegment.DataElementValue(3, 1)
                                        sRef = oSegment.DataElementValue(3, 2)
                                        sRef = oSegment.DataElementValue(3, 3)
                                        sRef = oSegment.DataElementValue(4, 1)
                                        sRef = oSegment.DataElementValue(4, 2)
                                        sRef = oSegment.DataElementValue(4, 3)
                                        sRef = oSegment.DataElementValue(4, 4)
                                        sRef = oSegment.DataElementValue(4, 5)
                                        sRef = oSegment.DataElementValue(5)
                                        sRef = oSegment.DataElementValue(6)
                                    Case "MEA"
                                        sRef = oSegment.DataElementValue(1)
                                        sRef = oSegment.DataElementValue(2, 1)
                                        sRef = oSegment.DataElementValue(2, 2)
                                        sRef = oSegment.DataElementValue(2, 3)
                                        sRef = oSegment.DataElementValue(2, 4)
                                        sRef = oSegment.DataElementValue(3, 1)
                                        sRef = oSegment.DataElementValue(3, 2)
                                        sRef = oSegment.DataElementValue(3, 3)
                                        sRef = oSegment.DataElementValue(3, 4)
                                        sRef = oSegment.DataElementValue(3, 5)
                                        sRef = oSegment.DataElementValue(4)
                                    Case "DIM"
                                        sRef = oSegment.DataElementValue(1)
                                        sRef = oSegment.DataElementValue(2, 1)
                                        sRef = oSegment.DataElementValue(2, 2)
                                        sRef = oSegment.DataElementValue(2, 3)
                                        sRef = oSegment.DataElementValue(2, 4)
                                    Case "TMP"
                                        sRef = oSegment.DataElementValue(1)
                                        sRef = oSegment.DataElementValue(2, 1)
                                        sRef = oSegment.DataElementValue(2, 2)
                                    Case "RNG"
                                        sRef = oSegment.DataElementValue(1)
                                        sRef = oSegment.DataElementValue(2, 1)
                                        sRef = oSegment.DataElementValue(2, 2)
                                        sRef = oSegment.DataElementValue(2, 3)
                                    Case "RFF"
                                        ' Only the BM reference is listed; with the generator's
                                        ' LOC\RFF this shows Bill of Lading: 1.
                                        sQualifier = oSegment.DataElementValue(1, 1)
                                        Select Case sQualifier
                                            Case "BM"
                                                ListBox1.Items.Add("Bill of Lading: " & oSegment.DataElementValue(1, 2))
                                                sRef = oSegment.DataElementValue(1, 3)
                                                sRef = oSegment.DataElementValue(1, 4)
                                                sRef = oSegment.DataElementValue(1, 5)
                                        End Select
                                End Select
                                'LOOP 6 - 
                            Case "SG6"
                                ' SG6 is the equipment group nested in SG5; btnGenerate writes its
                                ' EQD and NAD under LOC\EQD.
                                Select Case sSegmentId
                                    Case "EQD"
                                        sRef = oSegment.DataElementValue(1)
                                        ' Component 1 of element 2 is listed as the equipment id,
                                        ' and component 4 of element 3 as size and type. For the
                                        ' generated EQD these are CONTAINER and 2210.
                                        ListBox1.Items.Add("Equipment identification number: " & oSegment.DataElementValue(2, 1))
                                        sRef = oSegment.DataElementValue(2, 2)
                                        sRef = oSegment.DataElementValue(2, 3)
                                        sRef = oSegment.DataElementValue(2, 4)
                                        sRef = oSegment.DataElementValue(3, 1)
                                        sRef = oSegment.DataElementValue(3, 2)
                                        sRef = oSegment.DataElementValue(3, 3)
                                        ListBox1.Items.Add("Equipment size and type: " & oSegment.DataElementValue(3, 4))
                                        sRef = oSegment.DataElementValue(4)
                                        sRef = oSegment.DataElementValue(5)
                                        sRef = oSegment.DataElementValue(6)
                                    Case "EQA"
                                        sRef = oSegment.DataElementValue(1)
                                        sRef = oSegment.DataElementValue(2, 1)
                                        sRef = oSegment.DataElementValue(2, 2)
                                        sRef = oSegment.DataElementValue(2, 3)
                                        sRef = oSegment.DataElementValue(2, 4)
                                    Case "NAD"
                                        sRef = oSegment.DataElementValue(1)
                                        ' Unlike NAD in the party groups, this NAD lists all three
                                        ' components of element 2; the generated one gives TSL,
                                        ' 172 and 20.
                                        ListBox1.Items.Add("Party identification: " & oSegment.DataElementValue(2, 1))
                                        ListBox1.Items.Add("Code list qualifier:" & oSegment.DataElementValue(2, 2))
                                        ListBox1.Items.Add("Code list responsible agency, coded: " & oSegment.DataElementValue(2, 3))
                                        sRef = oSegment.DataElementValue(3, 1)
                                        sRef = oSegment.DataElementValue(3, 2)
                                        sRef = oSegment.DataElementValue(3, 3)
                                        sRef = oSegment.DataElementValue(3, 4)
                                        sRef = oSegment.DataElementValue(3, 5)
                                        sRef = oSegment.DataElementValue(4, 1)
                                        sRef = oSegment.DataElementValue(4, 2)
                                        sRef = oSegment.DataElementValue(4, 3)
                                        sRef = oSegment.DataElementValue(4, 4)
                                        sRef = oSegment.DataElementValue(4, 5)
                                        sRef = oSegment.DataElementValue(4, 6)
                                        sRef = oSegment.DataElementValue(5, 1)
                                        sRef = oSegment.DataElementValue(5, 2)
                                        sRef = oSegment.DataElementValue(5, 3)
                                        sRef = oSegment.DataElementValue(5, 4)
                                        sRef = oSegment.DataElementValue(6)
                                        sRef = oSegment.DataElementValue(7, 1)
                                        sRef = oSegment.DataElementValue(7, 2)
                                        sRef = oSegment.DataElementValue(7, 3)
                                        sRef = oSegment.DataElementValue(7, 4)
                                        sRef = oSegment.DataElementValue(8)
                                        sRef = oSegment.DataElementValue(9)
                                    Case "RFF"
                                        sRef = oSegment.DataElementValue(1, 1)
                                        sRef = oSegment.DataElementValue(1, 2)
                                        sRef = oSegment.DataElementValue(1, 3)
                                        sRef = oSegment.DataElementValue(1, 4)
                                        sRef = oSegment.DataElementValue(1, 5)
                                End Select
                                'LOOP 7
                            Case "SG7"
                                Select Case sSegmentId
                                    Case "DGS"
                                        sRef = oSegment.DataElementValue(1)
                                        sRef = oSegment.DataElementValue(2, 1)
                                        sRef = oSegment.DataElementValue(2, 2)
                                        sRef = oSegment.DataElementValue(2, 3)
                                        sRef = oSegment.DataElementValue(3, 1)
                                        sRef = oSegment.DataElementValue(3, 2)
                                        sRef = oSegment.DataElementValue(4, 1)
                                        sRef = oSegment.DataElementValue(4, 2)
                                        sRef = oSegment.DataElementValue(5)
                                        sRef = oSegment.DataElementValue(6)
                                        sRef = oSegment.DataElementValue(7)
                                        sRef = oSegment.DataElementValue(8)
                                        sRef = oSegment.DataElementValue(9, 1)
                                        sRef = oSegment.DataElementValue(9, 2)
                                        sRef = oSegment.DataElementValue(10, 1)
                                        sRef = oSegment.DataElementValue(10, 2)
                                        sRef = oSegment.DataElementValue(10, 3)
                                        sRef = oSegment.DataElementValue(11)
                                        sRef = oSegment.DataElementValue(12)
                                        sRef = oSegment.DataElementValue(13)
                                    Case "FTX"
                                        sRef = oSegment.DataElementValue(1)
                                        sRef = oSegment.DataElementValue(2)
                                        sRef = oSegment.DataElementValue(3, 1)
                                        sRef = oSegment.DataElementValue(3, 2)
                                        sRef = oSegment.DataElementValue(3, 3)
                                        sRef = oSegment.DataElementValue(4, 1)
                                        sRef = oSegment.DataElementValue(4, 2)
                                        sRef = oSegment.DataElementValue(4, 3)
                                        sRef = oSegment.DataElementValue(4, 4)
                                        sRef = oSegment.DataElementValue(4, 5)
                                        sRef = oSegment.DataElementValue(5)
                                        sRef = oSegment.DataElementValue(6)
                                End Select
                        End Select
                End Select

                ' Set reuses the same local for each segment in turn. Without this line oSegment
                ' never changes and the loop does not end.
                ediDataSegment.Set(oSegment, oSegment.Next)
            Loop
        End With

        ' Shown after the whole file has been walked and before the objects are released.
        MessageBox.Show("Done")

        ' The schemas came from oDoc and are released before it. oSegment is Nothing once the walk
        ' has finished, so it has nothing to release.
        oSchemas.Dispose()
        oDoc.Dispose()
    End Sub

    ''' <summary>
    ''' Builds one interchange holding one BAPLIE message, saves it to OUTPUT\EDI_Baplie_output.edi
    ''' under FilePath and shows the text. Each segment is created through the message with a path
    ''' of group and segment IDs, then filled by element and component index, in the order the
    ''' segments appear in the message. The values mirror what btnTranslate lists, so the qualifiers
    ''' chosen here are the ones it recognises.
    ''' </summary>
    Private Sub btnGenerate_Click(sender As Object, e As EventArgs) Handles btnGenerate.Click
        Dim oDoc As ediDocument = Nothing
        Dim oSchemas As ediSchemas = Nothing
        Dim oInt As ediInterchange = Nothing
        Dim oSet As ediTransactionSet = Nothing
        Dim oSeg As ediDataSegment = Nothing

        ' Same SEF as btnTranslate. The output goes to an OUTPUT folder beside EDI and SEF, so the
        ' sample input that btnTranslate reads is not overwritten.
        Dim BaplieSef As String = Path.Combine(FilePath, "SEF", "BAPLIE_D04B.EVAL0.SEF")
        Dim OutputEdi As String = Path.Combine(FilePath, "OUTPUT", "EDI_Baplie_output.edi")

        ediDocument.Set(oDoc, New ediDocument())
        ediSchemas.Set(oSchemas, oDoc.GetSchemas())
        oSchemas.EnableStandardReference = False

        With oDoc
            ' A forward write cursor matches the strictly top-to-bottom creation below: each
            ' CreateDataSegment call follows the previous one in message order.
            .CursorType = DocumentCursorTypeConstants.Cursor_ForwardWrite
            .Property(DocumentPropertyIDConstants.Property_DocumentBufferIO) = 2000
            ' The schema is loaded before any interchange or segment is created, because the
            ' segment paths below are resolved against it.
            .LoadSchema(BaplieSef, SchemaTypeIDConstants.Schema_Standard_Exchange_Format)
            ' Adding vbNewLine to the segment terminator puts each segment on its own line in the
            ' saved file and in the message box.
            .SegmentTerminator = "'" & vbNewLine
            .ElementTerminator = "+"
            .CompositeTerminator = ":"
            .ReleaseIndicator = "?"
            .Option(DocumentOptionIDConstants.OptDocument_ServiceSegment) = 1

            ' UN and D04B give the agency and version of the interchange. Its header segment is
            ' fetched next, not created, and is filled in place.
            ediInterchange.Set(oInt, .CreateInterchange("UN", "D04B"))

            ' The existing comments label the UNB fields; components (2, x) and (3, x) mirror each
            ' other for sender and recipient.
            ediDataSegment.Set(oSeg, oInt.GetDataSegmentHeader())
            oSeg.DataElementValue(1, 1) = "UNOA"        'Syntax id 
            oSeg.DataElementValue(1, 2) = "2"           'Syntax version  number 
            oSeg.DataElementValue(2, 1) = "SENDER ID"   'Interchange sender identification 
            oSeg.DataElementValue(2, 2) = "ZZZ"         'Interchange sender identification qualifier         
            oSeg.DataElementValue(2, 3) = "A1B2C3D4E5"  'Interchange sender internal identification 
            oSeg.DataElementValue(3, 1) = "RECEIVER ID" 'Interchange recipient identification 
            oSeg.DataElementValue(3, 2) = "ZZZ"         'Interchange recipient identification qualifier        
            oSeg.DataElementValue(3, 3) = "A1B2C3D4E5"  'Interchange recipient internal identification 
            oSeg.DataElementValue(4, 1) = "091022"      'Date 
            oSeg.DataElementValue(4, 2) = "0101"        'Time 
            oSeg.DataElementValue(5) = "000023"  'Interchange control reference 
            oSeg.DataElementValue(11) = "1"             'Application reference    

            ' The message is created inside oInt, and its UNH header is obtained from the message
            ' the same way the UNB came from the interchange.
            ediTransactionSet.Set(oSet, oInt.CreateTransactionSet("BAPLIE"))

            ediDataSegment.Set(oSeg, oSet.GetDataSegmentHeader())
            ' Element 1 is the message reference and composite 2 the message identifier. Its
            ' components 2 to 4 are what btnTranslate lists as version, release and controlling
            ' agency.
            oSeg.DataElementValue(1) = "1"
            oSeg.DataElementValue(2, 1) = "BAPLIE"
            oSeg.DataElementValue(2, 2) = "D"
            oSeg.DataElementValue(2, 3) = "04B"
            oSeg.DataElementValue(2, 4) = "UN"
            oSeg.DataElementValue(2, 5) = ""
            oSeg.DataElementValue(2, 6) = "A1B2C3"
            oSeg.DataElementValue(2, 7) = "AA"

            ' BGM and DTM carry no group prefix because they sit at message header level, which
            ' the reader sees as an empty LoopID.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("BGM"))
            oSeg.DataElementValue(2, 1) = "2343"
            oSeg.DataElementValue(3) = "9"

            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("DTM"))
            oSeg.DataElementValue(1, 1) = "137"
            oSeg.DataElementValue(1, 2) = "0910301200"
            oSeg.DataElementValue(1, 3) = "201"

            'loop 1
            Dim bCreateSG1 As Boolean = True
            ' Group paths take the form trigger\segment. RFF\RFF starts the RFF group with its
            ' first segment, and RFF\DTM adds to the same group, which the reader receives as SG1.
            oSeg = oSet.CreateDataSegment("RFF\RFF")
            oSeg.DataElementValue(1, 1) = "AGO"
            oSeg.DataElementValue(1, 2) = "A3893"

            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("RFF\DTM"))
            oSeg.DataElementValue(1, 1) = "171"              'Date/time/period qualifier 
            oSeg.DataElementValue(1, 2) = "20090522"         'Date/time/period 
            oSeg.DataElementValue(1, 3) = "203"

            'loop 2
            Dim bCreateSG2 As Boolean = True
            ' NAD\NAD opens the party group, which is read back as SG2.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("NAD\NAD"))
            oSeg.DataElementValue(1) = "CA"
            oSeg.DataElementValue(2, 1) = "HSD"
            oSeg.DataElementValue(2, 2) = "LINES"
            oSeg.DataElementValue(2, 3) = "306"

            'loop 3
            Dim bCreateSG3 As Boolean = True

            ' Three levels in the path nest the contact group under the party group. CTA opens it
            ' and COM follows inside; the reader handles both in its SG2/SG3 branch.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("NAD\CTA\CTA"))
            oSeg.DataElementValue(1) = "AH"
            oSeg.DataElementValue(2, 1) = "STOW CENTER"
            oSeg.DataElementValue(2, 2) = "JOHN SMITH"

            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("NAD\CTA\COM"))
            oSeg.DataElementValue(1, 1) = "5555551234"
            oSeg.DataElementValue(1, 2) = "TE"

            'loop 4
            Dim bCreateSG4 As Boolean = True

            ' TDT\TDT opens the transport group, read back as SG4. Element 8 carries IMONUMBER in
            ' component 1 and 146 in component 2.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("TDT\TDT"))
            oSeg.DataElementValue(1) = "20"
            oSeg.DataElementValue(2) = "RFN234"
            oSeg.DataElementValue(4, 1) = ""
            oSeg.DataElementValue(4, 2) = "103"
            oSeg.DataElementValue(4, 4) = "MEAN TRANS"
            oSeg.DataElementValue(8, 1) = "IMONUMBER"
            oSeg.DataElementValue(8, 2) = "146"

            ' The two LOC segments in this group differ only by the (2) suffix on the second path.
            ' Their qualifiers, 5 and 61, are the ones the reader lists as departure place and
            ' next port of call.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("TDT\LOC"))
            oSeg.DataElementValue(1) = "5"
            oSeg.DataElementValue(2, 1) = "DEPARTPLACE"

            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("TDT\LOC(2)"))
            oSeg.DataElementValue(1) = "61"
            oSeg.DataElementValue(2, 1) = "NEXTPORTOFCALL"

            ' DTM, DTM(2) and DTM(3) write three dates in one TDT group with qualifiers 178, 133
            ' and 132, each with 201 in component 3.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("TDT\DTM"))
            oSeg.DataElementValue(1, 1) = "178"
            oSeg.DataElementValue(1, 2) = "0910301230"
            oSeg.DataElementValue(1, 3) = "201"

            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("TDT\DTM(2)"))
            oSeg.DataElementValue(1, 1) = "133"
            oSeg.DataElementValue(1, 2) = "0910011230"
            oSeg.DataElementValue(1, 3) = "201"

            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("TDT\DTM(3)"))
            oSeg.DataElementValue(1, 1) = "132"
            oSeg.DataElementValue(1, 2) = "0910291230"
            oSeg.DataElementValue(1, 3) = "201"

            ' The last segment of the TDT group; its component 2 is what the reader lists as
            ' Reference number.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("TDT\RFF"))
            oSeg.DataElementValue(1, 1) = "VON"
            oSeg.DataElementValue(1, 2) = "VOYAGENUMBER"

            'loop 5
            Dim bCreateSG5 As Boolean = True
            ' LOC\LOC opens the group the reader sees as SG5. This first LOC has qualifier 147 and
            ' is followed by a MEA that sets composite 3 to KGM and 23000 and leaves element 2
            ' unset.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("LOC\LOC"))
            oSeg.DataElementValue(1) = "147"
            oSeg.DataElementValue(2, 1) = "0050302"
            oSeg.DataElementValue(2, 2) = ""
            oSeg.DataElementValue(2, 3) = "5"
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("LOC\MEA"))
            oSeg.DataElementValue(1) = "WT"
            oSeg.DataElementValue(3, 1) = "KGM"
            oSeg.DataElementValue(3, 2) = "23000"

            ' The same LOC\LOC path is used again, followed by LOC(2) and LOC(3), for qualifiers
            ' 6, 12 and 83. These are the three the reader maps to its ward bed, discharge port
            ' and delivery labels.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("LOC\LOC"))
            oSeg.DataElementValue(1) = "6"
            oSeg.DataElementValue(2, 1) = "WARDBED"

            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("LOC\LOC(2)"))
            oSeg.DataElementValue(1) = "12"
            oSeg.DataElementValue(2, 1) = "PORTOFDISCHARGE"

            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("LOC\LOC(3)"))
            oSeg.DataElementValue(1) = "83"
            oSeg.DataElementValue(2, 1) = "PLACEOFDELIVERY"

            ' This BM reference becomes the reader's Bill of Lading entry.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("LOC\RFF"))
            oSeg.DataElementValue(1, 1) = "BM"
            oSeg.DataElementValue(1, 2) = "1"

            'loop 6
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("LOC\EQD\EQD"))
            ' Created through LOC\EQD\EQD, this segment opens the equipment group nested under
            ' LOC, the reader's SG6. Element 6 is set to 5 while elements 4 and 5 stay unset.
            oSeg.DataElementValue(1) = "CN"
            oSeg.DataElementValue(2, 1) = "CONTAINER"
            oSeg.DataElementValue(3, 4) = "2210"
            oSeg.DataElementValue(6) = "5"

            ' The LOC\EQD prefix places this NAD in the equipment group, not the party group, so
            ' the reader lists all three components of its element 2.
            ediDataSegment.Set(oSeg, oSet.CreateDataSegment("LOC\EQD\NAD"))
            oSeg.DataElementValue(1) = "CA"
            oSeg.DataElementValue(2, 1) = "TSL"
            oSeg.DataElementValue(2, 2) = "172"
            oSeg.DataElementValue(2, 3) = "20"
            'End loop 6

            .Save(OutputEdi)
        End With
        ' GetEdiString returns the generated text, shown only after it has been saved.
        MessageBox.Show(oDoc.GetEdiString())

        ' The segment, message, interchange and schemas came from oDoc and are released before it.
        oSeg.Dispose()
        oSet.Dispose()
        oInt.Dispose()
        oSchemas.Dispose()
        oDoc.Dispose()
    End Sub

    ''' <summary>
    ''' Derives the project root from where the executable runs. It takes the folder of the running
    ''' assembly, finds the last occurrence of the assembly name in that path, and cuts the path
    ''' just after it. For an assembly named vbNetBAPLIE running from C:\work\vbNetBAPLIE\bin\Debug,
    ''' PosLast is 8, RootPath is C:\work\vbNetBAPLIE and FilePath becomes
    ''' C:\work\vbNetBAPLIE\FILES\.
    ''' </summary>
    Private Sub frmBaplie_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim LocalPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        ' The assembly's simple name, read from its own file, is the marker searched for in the
        ' folder path.
        Dim AsmName As System.Reflection.AssemblyName = System.Reflection.AssemblyName.GetAssemblyName(
                                                System.Reflection.Assembly.GetExecutingAssembly().Location)
        Dim AppName As String = AsmName.Name
        ' LastIndexOf is case-sensitive and returns -1 when the name is absent from the folder
        ' path. Substring then throws ArgumentOutOfRangeException and FilePath stays empty.
        Dim PosLast As Integer = LocalPath.LastIndexOf(AppName)
        Dim RootPath As String = LocalPath.Substring(0, PosLast) & AppName
        ' The trailing backslash is kept; Path.Combine joins later parts onto it without adding
        ' another.
        FilePath = Path.Combine(RootPath, "FILES\")

    End Sub

End Class
