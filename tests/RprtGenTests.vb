' Each test starts the built program as a user does, under Mono with the Word stand-in of stubs/,
' on files that it writes into its own folder, and reads the text that the stand-in saved.
Public Class RprtGenTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test gets its own temporary folder, which
    ''' Dispose deletes.
    ''' </summary>
    ReadOnly dir As String = Directory.CreateTempSubdirectory("rprtgen").FullName
    ''' <summary>
    ''' Standard output of the program's run, compared with the saved file in
    ''' ShowPrintsTheSavedDocument.
    ''' </summary>
    Dim shown As String
    ''' <summary>
    ''' Contents of the poor= file, one text per line and taken by position, so the empty ninth and
    ''' tenth lines still hold their places.
    ''' </summary>
    Const Trans As String = "title failed|Contents|toc failed|Overview|MARK|Picture|no picture|overview failed|||content failed|.bin|.png"

    ' Lines are separated by "|"; link 1 is a 64 by 32 pixel logo, link 2 a 100 by 1000 pixel map.
    Function Report(Optional content As String = "# Intro|Some text.", Optional title As String = "# Report|Sub one|Sub two|## Part|Client|Date",
                    Optional overview As String = "## Goal|Aim one.|MARK here|![Map][2]", Optional poor As String = Trans,
                    Optional show As String = "false", Optional links As String = "1: img\logo.png ""Logo""|2: img\map.png ""Map""") As String()
        ' After the Replace below, this becomes a line of spaced dashes on its own between the
        ' sections.
        Const Sep As String = "|- - - - - - - - - - - - - - - - - - - |"
        Png("img/logo.png", 64, 32)
        Png("img/map.png", 100, 1000)
        ' Sections in order: title, the contents heading, overview, content, then the numbered
        ' link list.
        File.WriteAllText(dir & "/c.txt", (title & Sep & "Contents" & Sep & overview & Sep & content & Sep & links).Replace("|", vbLf))
        File.WriteAllText(dir & "/t.txt", poor.Replace("|", vbLf))
        Dim start As New ProcessStartInfo("mono", AppContext.BaseDirectory & "../../../../src/bin/Debug/net48/App.exe from=" & dir &
                                          "/c.txt to=" & dir & "/r.docx poor=" & dir & "/t.txt show=" & show) With {.RedirectStandardOutput = True}
        ' Lets Mono open paths written with backslashes, such as img\logo.png, which the expected
        ' lines keep as written.
        start.Environment("MONO_IOMAP") = "all"
        Using run As Process = Process.Start(start)
            ' Output is read to its end before WaitForExit, so a full pipe cannot leave the
            ' program blocked while the test waits.
            shown = run.StandardOutput.ReadToEnd()
            run.WaitForExit()
            Assert.Equal(0, run.ExitCode)
        End Using
        Return File.ReadAllLines(dir & "/r.docx")
    End Function

    ' A PNG's signature and header, which give its size.
    Sub Png(name As String, width As Integer, height As Integer)
        Directory.CreateDirectory(Path.GetDirectoryName(dir & "/" & name))
        File.WriteAllBytes(dir & "/" & name, New Byte() {137, 80, 78, 71, 13, 10, 26, 10, 0, 0, 0, 13, 73, 72, 68, 82,
                           0, 0, CByte(width >> 8), CByte(width And 255), 0, 0, CByte(height >> 8), CByte(height And 255), 8, 0, 0, 0, 0})
    End Sub

    ' The expected lines stand together, in this order.
    Shared Sub Follows(lines As String(), ParamArray expected As String())
        ' Only the first occurrence of expected(0) is checked, so a first line that repeats
        ' earlier must be chosen with care.
        Dim i As Integer = Array.IndexOf(lines, expected(0))
        Assert.True(i >= 0, "missing: " & expected(0))
        Assert.Equal(expected, lines.Skip(i).Take(expected.Length))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(dir, True)
    End Sub

    <Fact> Sub ReportHoldsTheSectionsInOrder()
        Dim lines = Report()
        ' "# Report" keeps its space after the hash; a bold 24-point run prints as {24pt}**
        ' Report**.
        Assert.Equal("Normal (centred): {24pt}** Report**", lines.First())
        Assert.True(Array.IndexOf(lines, "Heading 1 (centred): Contents") < Array.IndexOf(lines, "Heading 1: Overview"))
        Assert.True(Array.IndexOf(lines, "Heading 1: Overview") < Array.IndexOf(lines, "Heading 1:  Intro"))
        Assert.Equal("Normal: Some text.", lines.Last())
        ' One page break each after the title page, the contents and the overview.
        Assert.Equal(3, lines.Count(Function(l) l = "--- page break ---"))
    End Sub

    <Fact> Sub TitlePage()
        Follows(Report(), "Normal (centred): {24pt}** Report**", "Normal (centred): _Sub one_", "Normal (centred): _Sub two_", "Normal (centred): ",
                "Normal (centred): {24pt}** Part**", "Normal (centred): _Client Date_", "Normal (centred): ", "Normal (centred): ", "Normal (centred): ",
                "Normal (centred): [picture " & dir & "/img\logo.png 48x24pt]", "Normal (centred): www.company.example", "--- page break ---")
    End Sub

    <Fact> Sub ImageTitleTakesLinkTwoForTheLogo()
        Dim lines = Report(title:="![Banner][1]|Sub one|Sub two|## Part|Client|Date")
        Follows(lines, "Normal (centred): [picture " & dir & "/img\logo.png 48x24pt]", "Normal (centred): _Sub one_")
        ' On the title page the map keeps its full size: 100 by 1000 pixels gives 75x750pt.
        Assert.Contains("Normal (centred): [picture " & dir & "/img\map.png 75x750pt]", lines)
    End Sub

    <Fact> Sub ShortTitleGivesTheMessage()
        Dim lines = Report(title:="# Report|Sub one")
        Dim i As Integer = Array.IndexOf(lines, "--- page break ---")
        Assert.Equal("Normal (centred): _Sub one_", lines(1))
        ' Too few title lines put the first translated text at the end of the title page.
        Assert.EndsWith("title failed", lines(i - 1))
        Assert.Equal("Heading 1 (centred): Contents", lines(i + 1))
    End Sub

    <Fact> Sub TableOfContentsListsHeadingsWithPages()
        ' Contents sits on page 2 after one break; each heading level past 1 adds two spaces, so "
        ' Detail" at level 2 gets four.
        Follows(Report("# Intro|## Detail"), "Heading 1 (centred): Contents", "TOC: Contents ... 2", "TOC: Overview ... 3", "TOC: Picture ... 3",
                "TOC:  Intro ... 4", "TOC:    Detail ... 4", "--- page break ---")
    End Sub

    <Fact> Sub OverviewTextAndCappedPicture()
        ' The map is capped at 8 inches high, 576pt, and the kept ratio gives a width of 75 × 576
        ' / 750 = 57.6, shown as 58.
        Follows(Report(), "Heading 1: Overview", "Normal: ", "Normal: Aim one.", "Heading 1: Picture",
                "Normal (centred): [picture " & dir & "/img\map.png 58x576pt]", "--- page break ---")
        ' A link line without a quote keeps its number, so link 3 is still the third line.
        Follows(Report(overview:="## Goal|Aim one.|MARK here|![Map][3]", links:="1: img\logo.png ""Logo""|2: img\logo.png|3: img\map.png ""Map"""),
                "Heading 1: Picture", "Normal (centred): [picture " & dir & "/img\map.png 58x576pt]")
    End Sub

    <Fact> Sub OverviewWithoutMarkerKeepsItsLastLine()
        ' Without the marker line no picture is found, so the translated "no picture" text stands
        ' instead.
        Follows(Report(overview:="## Goal|Aim one.|Aim two."), "Heading 1: Overview", "Normal: ", "Normal: Aim one.", "Normal: Aim two.",
                "Heading 1: Picture", "Normal (centred): no picture", "--- page break ---")
    End Sub

    <Fact> Sub HeadingLevels()
        ' A hash counts only at the start of a line.
        Follows(Report("# One|## Two|### Three|#### Four|x # y"), "Heading 1:  One", "Heading 2:  Two", "Heading 3:  Three", "Heading 4:  Four", "Normal: x # y")
    End Sub

    <Fact> Sub Emphasis()
        Follows(Report("a **b** c|_i_ d|**_bi_** e|_**ib**_|no **close"),
                "Normal: a **b** c", "Normal: _i_ d", "Normal: **_bi_** e", "Normal: **_ib_**", "Normal: no **close")
    End Sub

    <Fact> Sub TableAfterHeadingHasBoldShadedFirstRow()
        ' Rows are padded to the widest row, so the first row has an empty third cell; after a
        ' heading the first row is bold and shaded.
        Follows(Report("# H|<csv>|a,b|c,**d**,e|</csv>|after"),
                "Heading 1:  H", "| **a** | **b** |  | (shaded)", "| c | ** d ** | e |", "Normal: ", "Normal: after")
    End Sub

    <Fact> Sub TableBeforeAnyHeadingIsPlain()
        Follows(Report("<tsv>|a" & vbTab & "b|</tsv>|# H"), "| a | b |", "Normal: ", "Heading 1:  H")
    End Sub

    <Fact> Sub TableWithoutClosingTagEndsTheContent()
        Dim lines = Report("# H|<csv>|a,b")
        Assert.EndsWith("content failed", lines.Last())
        Assert.DoesNotContain(lines, Function(l) l.StartsWith("|"))
    End Sub

    <Fact> Sub WideGraphIsScaledToSixInches()
        Png("images/wide.png", 800, 400)
        ' 800 by 400 pixels is 600 by 300 points, scaled down to 6 inches: 432 wide, 432 × 300 /
        ' 600 = 216 high.
        Assert.Equal("Normal: [picture " & dir & "//images/wide.png 432x216pt]", Report("![wide]").Last())
    End Sub

    <Fact> Sub GraphObjectBeforePictureAndMissingGraph()
        Png("images/both.png", 10, 10)
        File.WriteAllText(dir & "/images/both.bin", "sheet")
        ' The .bin object wins over the .png of the same name, and a graph with neither file adds
        ' no line before "end".
        Follows(Report("![both]|![none]|end"), "Normal: [object " & dir & "//images/both.bin]", "Normal: end")
    End Sub

    <Fact> Sub AnotherTranslationsFileGivesAnotherLanguage()
        Dim lines = Report(overview:="## Ziel|Eins.|MARKE|![Karte][2]", poor:="Titel fehlt|Inhalt|x|Überblick|MARKE|Bild|kein Bild|y|||z|.bin|.png")
        Follows(lines, "Heading 1 (centred): Inhalt", "TOC: Inhalt ... 2", "TOC: Überblick ... 3", "TOC: Bild ... 3")
        Follows(lines, "Normal: Eins.", "Heading 1: Bild", "Normal (centred): [picture " & dir & "/img\map.png 58x576pt]")
    End Sub

    <Fact> Sub ShowPrintsTheSavedDocument()
        Report(show:="true")
        Assert.Equal(File.ReadAllText(dir & "/r.docx"), shown)
    End Sub
End Class
