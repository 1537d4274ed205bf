''' <summary>
''' Clicks the form's buttons as a user would. One class, so that xunit runs the form on one thread.
''' </summary>
Public Class FormTests
    ''' <summary>Shows the form (its Load sets the paths), clicks the button and closes the message box.</summary>
    Private Shared Function Click(buttonName As String) As frmBaplie
        ' Shows the form non-modally so that its controls exist and its Load handler has run
        ' before the click.
        Dim form As New frmBaplie()
        form.Show()
        ' This is a Windows Forms timer, so its Tick runs on this thread. While PerformClick waits
        ' in a modal message box, that box's message loop still raises Tick, and the handler
        ' closes every form except the test form.
        Dim closer As New Timer With {.Interval = 200}
        AddHandler closer.Tick, Sub()
                                    ' ToList copies the open forms first, because closing a form
                                    ' changes Application.OpenForms while it would still be
                                    ' enumerated.
                                    For Each other In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot form).ToList()
                                        other.Close()
                                    Next
                                End Sub
        closer.Start()
        ' PerformClick returns only after the click handler finishes, including any message box
        ' that the timer dismissed.
        CType(form.Controls(buttonName), Button).PerformClick()
        ' Stopped here so the timer cannot close forms that later tests open.
        closer.Stop()
        Return form
    End Function

    <Fact>
    Public Sub TranslateListsTheSample()
        Dim form = Click("btnTranslate")
        ' The list is read before the form closes and its controls are gone.
        Dim listed = CType(form.Controls("ListBox1"), ListBox).Items.Cast(Of String)().ToArray()
        form.Close()
        ' These ten lines describe the first container. The second container repeats only the last
        ' three, taken by container.Skip(7).
        Dim container = {"Place/location id: 0050302", "Ward bed: NLRTM", "Port of discharge: BEANR",
            "Place of delivery: DEHAM", "Bill of Lading: BL+4711", "Equipment identification number: ABCU1234560",
            "Equipment size and type: 2210", "Party identification: TSL", "Code list qualifier:172",
            "Code list responsible agency, coded: 20"}
        ' There are 19 header lines, 10 for the first container, 7 lines of its own for the second
        ' and 3 reused, making 39 in order.
        Dim expected = {"Syntax Id: UNOA", "Syntax version number: 2", "Interchange sender id: SENDER ID",
            "Recipient id: RECEIVER ID", "Interchange control reference: 000023", "Message version number: D",
            "Message release number: 04B", "Controlling agency: UN", "Document/message number: 2343",
            "Document date: 0910301200", "Transport stage qualifier: 20", "Conveyance reference number: RFN234",
            "Type of means of transport: MEAN TRANS", "Place of departure: NLRTM", "Next port of call: BEANR",
            "Arrival date actual: 0910301230", "Departure date estimate: 0910011230",
            "Arrival date estimate: 0910291230", "Reference number: VOY0921"}.
            Concat(container).
            Concat({"Place/location id: 0070482", "Ward bed: NLRTM", "Port of discharge: BEANR",
            "Place of delivery: FRLEH", "Bill of Lading: BL4712", "Equipment identification number: ABCU7654321",
            "Equipment size and type: 4510"}).Concat(container.Skip(7))
        Assert.Equal(expected, listed)
    End Sub

    <Fact>
    Public Sub GenerateSavesTheMessage()
        ' Climbs four folders up from the test assembly's folder to reach the application
        ' project's FILES\OUTPUT file.
        Dim output = Path.Combine(Path.GetDirectoryName(GetType(FormTests).Assembly.Location), "..", "..", "..", "..", "vbNetBAPLIE", "FILES", "OUTPUT", "EDI_Baplie_output.edi")
        ' Deleting first keeps a file from an earlier run from passing the check.
        File.Delete(output)
        Click("btnGenerate").Close()
        ' UNT+24 counts 22 segments between UNH and UNT plus those two. The closing "" makes the
        ' text end with a CRLF.
        Assert.Equal(String.Join(vbCrLf, {"UNA:+.? '",
            "UNB+UNOA:2+SENDER ID:ZZZ:A1B2C3D4E5+RECEIVER ID:ZZZ:A1B2C3D4E5+091022:0101+000023++++++1'",
            "UNH+1+BAPLIE:D:04B:UN::A1B2C3:AA'", "BGM++2343+9'", "DTM+137:0910301200:201'", "RFF+AGO:A3893'",
            "DTM+171:20090522:203'", "NAD+CA+HSD:LINES:306'", "CTA+AH+STOW CENTER:JOHN SMITH'", "COM+5555551234:TE'",
            "TDT+20+RFN234++:103::MEAN TRANS++++IMONUMBER:146'", "LOC+5+DEPARTPLACE'", "LOC+61+NEXTPORTOFCALL'",
            "DTM+178:0910301230:201'", "DTM+133:0910011230:201'", "DTM+132:0910291230:201'", "RFF+VON:VOYAGENUMBER'",
            "LOC+147+0050302::5'", "MEA+WT++KGM:23000'", "LOC+6+WARDBED'", "LOC+12+PORTOFDISCHARGE'",
            "LOC+83+PLACEOFDELIVERY'", "RFF+BM:1'", "EQD+CN+CONTAINER+:::2210+++5'", "NAD+CA+TSL:172:20'",
            "UNT+24+1'", "UNZ+1+000023'", ""}), File.ReadAllText(output))
    End Sub
End Class
