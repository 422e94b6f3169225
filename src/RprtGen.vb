Imports System.Collections
Imports System.IO
Imports System.Reflection
Imports System.Text

Module RprtGen

    Dim fileRdr As StreamReader
    Dim rootDir As String
    Dim contentFile As String
    Dim saveToFile As String
    Dim translationFile As String
    Dim wrdApp As Object
    Dim wrdDoc As Object
    Dim wrdSel As Object
    Dim showApp As Boolean
    Dim wrdTableCnt As Integer
    Dim pageSeparator As String
    Dim linkPgCount As Integer
    Dim linkPgLines As New ArrayList
    Dim transLines As New ArrayList
    Dim linkPaths As New ArrayList

    'Main function: parse command line arguments, read the content .txt file into memory,
    'then call the report builder functions to write the document.
    <STAThread()>
    Public Sub Main()
        Dim tempFileLines As Integer : tempFileLines = 0
        Dim fileLines As New ArrayList
        Dim tempTOCLines As Integer : tempTOCLines = 0
        Dim tableOfContentsLines As New ArrayList
        Dim tempObjLines As Integer : tempObjLines = 0
        Dim objectiveOverviewLines As New ArrayList
        Dim tempContLines As Integer : tempContLines = 0
        Dim contentLines As New ArrayList

        ParseCmdLine()


        ' The paths from ParseCmdLine are needed here. Translations must load before any Write
        ' call, since all of them read transLines.
        Initialize()
        Try
            InitializeTranslation()

            ' Each call consumes one section up to the next separator, so the calls follow the
            ' section order of the source, with links last.
            tempFileLines = ReadLines(fileLines)
            tempTOCLines = ReadLines(tableOfContentsLines)
            tempObjLines = ReadLines(objectiveOverviewLines)
            tempContLines = ReadLines(contentLines)
            linkPgCount = GetLinkRefs(linkPgLines)

            fileRdr.Close()

            WriteTitle(fileLines, tempFileLines)
            WriteTOC(tableOfContentsLines, tempTOCLines)
            WriteOverview(objectiveOverviewLines, tempObjLines)
            WriteContent(contentLines, tempContLines)

            Finalize()
        Catch When showApp = False
            ' A hidden Word would keep running after the error, so it is closed first.
            wrdApp.Quit()
            Throw
        End Try

    End Sub

    'Builds the "Title" section of the document.  Inserts the logo of the company,
    'then the part title, then the client and company name, then date.
    Public Sub WriteTitle(ByRef text As ArrayList, ByRef lnCnt As Integer)

        Dim logoIndex As Integer : logoIndex = 0
        Const cocWebSite As String = "www.company.example"

        Try
            wrdSel.ParagraphFormat.Alignment = 1

            ' A title line containing "!" is an image reference. logoIndex then picks the
            ' logo's link entry: entry 1 when the title is an image, entry 0 otherwise. The
            ' section needs at least six lines; fewer throw into the Catch.
            If text(0).Contains("!") Then
                HandleImg(text(0))
                logoIndex = 1
            Else
                TypeFormattedText(True, False, 24, text(0).Trim("#") & vbNewLine)
                logoIndex = 0
            End If

            TypeFormattedText(False, True, 12, text(1) & vbNewLine)
            TypeFormattedText(False, True, 12, text(2) & vbNewLine & vbNewLine)
            TypeFormattedText(True, False, 24, text(3).Trim("#") & vbNewLine)
            TypeFormattedText(False, True, 12, text(4) & " " & text(5) & vbNewLine & vbNewLine & vbNewLine & vbNewLine)

            wrdSel.InlineShapes.AddPicture(rootDir & linkPaths(logoIndex), False, True)
            wrdSel.TypeParagraph()

            TypeFormattedText(False, False, 12, cocWebSite)

            wrdSel.TypeParagraph()

        Catch ex As Exception
            TypeFormattedText(False, False, ex.Message)
            TypeFormattedText(False, False, transLines(0))
        End Try

        wrdSel.InsertBreak()

    End Sub

    Public Sub WriteTOC(ByRef text As ArrayList, ByRef lnCnt As Integer)

        Dim rngTOC As Object

        Try

            TypeStyledText(1, transLines(1))
            rngTOC = wrdSel.Range
            ' The True arguments turn on page numbers, hyperlinks and outline levels. The table is
            ' empty here. Finalize fills it once all headings exist and reads it as
            ' TablesOfContents(1), so it must stay the first one in the document.
            wrdDoc.TablesOfContents.Add(rngTOC, , , , , , , True, , True, , True)

        Catch ex As Exception
            TypeFormattedText(False, False, ex.Message)
            TypeFormattedText(False, False, transLines(2))
        End Try

        wrdSel.InsertBreak()

    End Sub

    Public Sub WriteOverview(ByRef text As ArrayList, ByRef lnCnt As Integer)

        Dim lnIndex As Integer
        Dim prevLine As String : prevLine = ""

        Try

            wrdSel.ParagraphFormat.Alignment = 0

            TypeStyledText(1, transLines(3))

            ' Reading starts after text(0). Each pass types the line read on the previous pass, so
            ' the first pass types an empty paragraph. The line containing the transLines(4)
            ' marker is read but never typed; without the marker, the last line is typed after the
            ' loop. On exit lnIndex points at the line after the marker, which is handed to HandleImg.
            lnIndex = 1
            While (lnIndex < lnCnt And Not prevLine.Contains(transLines(4)))
                TypeStyledText(0, prevLine)
                prevLine = text(lnIndex)
                lnIndex += 1
            End While
            If Not prevLine.Contains(transLines(4)) Then TypeStyledText(0, prevLine)

            TypeStyledText(1, transLines(5))
            wrdSel.ParagraphFormat.Alignment = 1

            ' If the marker never appears, transLines(6) is typed in place of the image.
            If lnIndex < lnCnt Then
                HandleImg(text(lnIndex))
            Else
                TypeStyledText(0, transLines(6))
            End If

        Catch ex As Exception
            TypeFormattedText(False, False, ex.Message)
            TypeFormattedText(False, False, transLines(7))
        End Try

        wrdSel.InsertBreak()

    End Sub

    Public Sub WriteContent(ByRef text As ArrayList, ByRef lnCnt As Integer)

        Dim lnIndex As Integer
        Dim curLine As String
        Dim isHeader As Boolean : isHeader = False

        Try

            wrdSel.ParagraphFormat.Alignment = 0

            For lnIndex = 0 To lnCnt - 1

                curLine = text(lnIndex)

                ' This test runs first, so any line holding "#" anywhere is a header, even an
                ' image line whose name contains one. Once a header is seen, isHeader stays True,
                ' and every later table gets a bold, shaded first row.
                If curLine.Contains("#") Then
                    isHeader = True
                    HandleHeader(curLine)

                ElseIf curLine.Equals("<csv>") Or curLine.Equals("<tsv>") Then
                    ' HandleTable returns the row count plus one, which lands lnIndex on the
                    ' closing tag; the loop's Next then steps past it. With the opening tag at
                    ' index 10 and two rows, lnIndex becomes 13, then 14.
                    lnIndex = lnIndex + HandleTable(text, lnIndex, lnCnt, isHeader)

                ElseIf curLine.Contains("![") Then
                    HandleGraph(curLine)

                Else
                    HandleText(curLine)

                End If
            Next

        Catch ex As Exception
            TypeFormattedText(False, False, ex.Message)
            TypeFormattedText(False, False, transLines(10))

        End Try

    End Sub

    Public Sub HandleHeader(ByRef text As String)

        Dim level As Integer : level = 0

        ' The longest prefix is tested first so that "###" is not taken as level 1. A line that
        ' holds "#" without starting with it gets level 0, the Normal style. Trim removes only
        ' leading and trailing "#".
        If text.StartsWith("####") Then
            level = 4
        ElseIf text.StartsWith("###") Then
            level = 3
        ElseIf text.StartsWith("##") Then
            level = 2
        ElseIf text.StartsWith("#") Then
            level = 1
        End If

        text = text.Trim("#")
        TypeStyledText(level, text)

    End Sub

    'Handles tabular input, written in comma-delimited csv format.
    'Because wordSel.Typetext() recognizes a tab delimited table, using
    'tsv format is recommended.
    Public Function HandleTable(ByRef lines As ArrayList, ByVal curLine As Integer, ByVal lineCnt As Integer, ByVal boldRowOne As Boolean) As Integer

        Dim rowCnt As Integer : rowCnt = 0
        Dim colCnt As Integer : colCnt = 0
        Dim rowLns As Integer : Dim colLns As Integer
        Dim content(,) As String
        Dim fileLine As String
        Dim isTabular As Boolean : isTabular = False
        Dim splitRow() As String : Dim splitCol() As String
        Dim rowCols As Integer : Dim numCols As Integer
        Dim commaSplit() As String : Dim tabSplit() As String

        fileLine = lines(curLine)

        If fileLine.Equals("<csv>") Then
            curLine += 1
            isTabular = False
        ElseIf fileLine.Equals("<tsv>") Then
            curLine += 1
            isTabular = True
        End If

        While True

            fileLine = lines(curLine + rowCnt)

            If curLine = lineCnt Or fileLine.Equals("</csv>") Or fileLine.Equals("</tsv>") Then
                Exit While
            End If

            rowCnt += 1
            rowCols = 0

            If (isTabular) Then
                tabSplit = fileLine.Split(vbTab)
                rowCols = tabSplit.GetLength(0)
            Else
                ' There is no quoting, so a comma inside a value starts a new column. The width is
                ' the widest row: "a,b" and "c,d,e" give a 2 by 3 table.
                commaSplit = fileLine.Split(",")
                rowCols = commaSplit.GetLength(0)
            End If

            If (rowCols > colCnt) Then
                colCnt = rowCols
            End If
        End While

        ' ReDim takes upper bounds, so one row and one column are spare; CreateTable reads only
        ' rowCnt by colCnt. Cells past the end of a short row stay Nothing and are left blank.
        ReDim content(rowCnt, colCnt)

        For rowLns = 0 To rowCnt - 1

            fileLine = lines(curLine + rowLns)

            If (isTabular) Then
                splitRow = fileLine.Split(vbTab)
                numCols = splitRow.GetLength(0)
                For colLns = 0 To numCols - 1
                    content(rowLns, colLns) = splitRow(colLns)
                Next
            Else
                splitCol = fileLine.Split(",")
                numCols = splitCol.GetLength(0)
                For colLns = 0 To numCols - 1
                    content(rowLns, colLns) = splitCol(colLns)
                Next
            End If
        Next

        CreateTable(rowCnt, colCnt, content, boldRowOne)

        ' This counts the lines consumed after the opening tag: the rows plus the closing tag.
        HandleTable = rowCnt + 1

    End Function

    'Create a shape at the definition point [fileName] of "text".  Assumes
    'the format:
    '
    '![fileName]
    '
    'fileName is to be included in the document, located in the images folder
    'beside the content file.
    Public Sub HandleGraph(ByRef text As String)

        Dim flPath As String

        Dim fileOpen As Integer = text.IndexOf("[") + 1
        Dim fileClose As Integer = text.IndexOf("]")
        Dim fileName As String
        Dim fileExists As Boolean
        Dim obj As Object
        Dim iHeight As Single

        Try
            ' The bracket text plus the transLines(11) suffix is tried first as an OLE object,
            ' then with transLines(12) as a picture. If neither file exists, nothing is inserted
            ' and no blank line follows.
            fileName = text.Substring(fileOpen, fileClose - fileOpen) & transLines(11)
            flPath = rootDir & Path.DirectorySeparatorChar & "images" & Path.DirectorySeparatorChar & fileName
            fileExists = File.Exists(flPath)

            If (fileExists) Then

                obj = wrdSel.InlineShapes.AddOLEObject(, flPath, False, False, Missing.Value, Missing.Value, Missing.Value, Missing.Value)

            Else
                fileName = text.Substring(fileOpen, fileClose - fileOpen) & transLines(12)
                flPath = rootDir & Path.DirectorySeparatorChar & "images" & Path.DirectorySeparatorChar & fileName
                fileExists = File.Exists(flPath)

                If (fileExists) Then
                    obj = wrdSel.InlineShapes.AddPicture(flPath, False, True)
                Else
                    Exit Sub 'Filename doesn't exist
                End If
            End If

        Catch
            Exit Sub 'fileName wasn't in [brackets]
        End Try

        ' A shape wider than 6 inches is scaled to 6 inches with its aspect ratio kept. The height
        ' is computed from the original width before the width changes: 8 by 4 inches becomes 6 by
        ' 3.
        If obj.Width > wrdApp.InchesToPoints(6) Then
            iHeight = obj.Height * (wrdApp.InchesToPoints(6) / obj.Width)
            obj.Width = (wrdApp.InchesToPoints(6))
            obj.Height = iHeight
        End If

        TypeFormattedText(False, False, 12, vbNewLine)

    End Sub

    Public Sub HandleText(ByRef line As String)

        Dim i_Bold As Integer
        Dim i_Italic As Integer
        Dim i_First As Integer
        Dim bold As Boolean : bold = False
        Dim italic As Boolean : italic = False
        Dim wrdLen As Integer
        Dim emphTerm As String
        Dim strBeg As String
        Dim strEnd As String
        Dim endPos As Integer

        i_Bold = line.IndexOf("**")
        ' Any underscore counts as an italic marker, including one inside a word.
        i_Italic = line.IndexOf("_")

        'bold, italic, increment
        If i_Bold >= 0 Or i_Italic >= 0 Then
            If i_Bold >= 0 And i_Italic >= 0 Then
                Dim later As Integer : later = Math.Max(i_Bold, i_Italic)
                Dim earlier As Integer : earlier = Math.Min(i_Bold, i_Italic)
                i_First = earlier
                ' When "**" sits directly before "_", or "_" directly before "**", the pair counts
                ' as one bold-italic marker. The closing marker searched for is its mirror image,
                ' so "**_x_**" closes on "_**".
                If earlier = i_Bold Then
                    If later - earlier = 2 Then
                        wrdLen = 3
                        bold = True
                        italic = True
                        emphTerm = "_**"
                    Else
                        wrdLen = 2
                        bold = True
                        italic = False
                        emphTerm = "**"
                    End If
                ElseIf later - earlier = 1 Then
                    wrdLen = 3
                    bold = True
                    italic = True
                    emphTerm = "**_"
                Else
                    wrdLen = 1
                    bold = False
                    italic = True
                    emphTerm = "_"
                End If
            ElseIf i_Bold >= 0 Then
                i_First = i_Bold
                wrdLen = 2
                bold = True
                italic = False
                emphTerm = "**"
            Else
                i_First = i_Italic
                wrdLen = 1
                bold = False
                italic = True
                emphTerm = "_"
            End If

            strBeg = line.Substring(0, i_First)
            strEnd = line.Substring(i_First + wrdLen)

            ' For "a **b** c", strBeg is "a ", strEnd is "b** c", the emphasised part is "b" and
            ' the recursive call types " c". Only that last plain piece ends with a newline, so a
            ' line's paragraph break comes from its final segment.
            endPos = strEnd.IndexOf(emphTerm)
            If endPos >= 0 Then
                Dim strEmph As String
                strEmph = strEnd.Substring(0, endPos)
                TypeFormattedText(False, False, strBeg)
                TypeFormattedText(bold, italic, strEmph)

                If strEnd.Length > wrdLen Then
                    Dim strNext As String
                    strNext = strEnd.Substring(endPos + wrdLen)
                    HandleText(strNext)
                End If

            Else
                'closing bold or italic tag not on the same line, so just don't emphasize at all
                TypeFormattedText(False, False, line & vbNewLine)

            End If


        Else
            TypeFormattedText(False, False, line & vbNewLine)

        End If

    End Sub

    'Alternate to include graphics as blocks of text.  Given a line containing
    '
    '![text][#]
    '
    'the corresponding image in with link declaration "# www.x.y" at the end 
    'of the document is inserted.
    'This method limits graphic insertion to text defined at the end of the doc
    'and has not been sufficiently tested. Adding graphics as formatted text is 
    'not recommended.
    Public Sub HandleImg(ByRef line As String)

        Dim imgNum As String
        Dim beg As Integer
        Dim close As Integer
        Dim fileNumber As Integer
        Dim obj As Object

        ' The number comes from the second bracket pair and is 1-based, so "![Chart][2]" uses
        ' linkPaths(1). A non-numeric value throws into the calling section's Try.
        beg = line.IndexOf("]") + 1
        Dim numOpen As Integer = line.IndexOf("[", beg) + 1
        close = line.IndexOf("]", beg)
        imgNum = line.Substring(numOpen, close - numOpen)
        fileNumber = Integer.Parse(imgNum) - 1

        obj = wrdSel.InlineShapes.AddPicture(rootDir & linkPaths(fileNumber), False, True)

        ' Only the height is capped here; the width is not touched.
        If obj.Height > wrdApp.InchesToPoints(8) Then
            obj.Height = wrdApp.InchesToPoints(8)
        End If

        wrdSel.TypeParagraph()

    End Sub


    Public Sub CreateTable(ByVal numRows As Integer, ByVal numCols As Integer, ByVal data(,) As String, ByVal rowOneBoldFlg As Boolean)

        Dim row As Integer : Dim col As Integer
        Dim cellText As String
        Dim objTbl As Object
        Dim cellFnt As Object
        Dim cell As Object

        Dim selRange As Object

        SetFontStyle(0)
        selRange = wrdSel.Range

        If numRows > 0 Then

            wrdDoc.Tables.Add(selRange, numRows:=numRows, NumColumns:=numCols)
            ' Tables(n) is addressed by this count, which matches only while every table in the
            ' document is added here, in order.
            wrdTableCnt += 1
            objTbl = wrdDoc.Tables(wrdTableCnt)
            objTbl.Borders.Enable = True
            objTbl.AllowAutoFit = True

            'Create emphasis on top row as necesssary
            'Shaded and bolded row:
            If (rowOneBoldFlg) Then
                objTbl.Rows(1).Cells.Shading.BackgroundPatternColorIndex = 16
                objTbl.Rows(1).Range.Bold = True
            End If

            'Take in and write data to the table
            For row = 0 To numRows - 1
                For col = 0 To numCols - 1

                    cellText = data(row, col)
                    cell = objTbl.Cell(row + 1, col + 1)
                    cellFnt = cell.Range.Font
                    If Not String.IsNullOrEmpty(cellText) Then
                        ' One "**" anywhere bolds the whole cell, and the markers become spaces
                        ' rather than being removed.
                        If cellText.Contains("**") Then
                            cellFnt.Bold = True
                            cellText = cellText.Replace("**", " ")
                        Else
                            cellFnt.Bold = rowOneBoldFlg And row = 0
                        End If
                        cellFnt.Italic = False
                        cell.Range.InsertAfter(cellText)
                    End If

                Next
            Next
            wrdSel.GoTo(3, -1)  'moves to the end of the document, assuming the table is the last thing written
            wrdSel.TypeParagraph() 'each table is followed by an empty line

        End If
    End Sub

    'set font to bold and italic or not according to the given Boolean 
    'variables
    Public Sub SetFontEmphasis(ByVal bold As Boolean, ByVal italic As Boolean)

        wrdSel.Font.Bold = bold
        wrdSel.Font.Italic = italic

    End Sub

    'Set style according to built in styles encoded. A Style of 0 resets
    'to default styling. Other values set font attributes based on templates
    Public Sub SetFontStyle(ByVal level As Integer)

        ' The negative values are Word built-in style IDs: -1 Normal, -2 to -5 Heading 1 to
        ' Heading 4. The heading styles are what the table of contents collects.
        Select Case level
            Case 1
                wrdSel.Style = -2
            Case 2
                wrdSel.Style = -3
            Case 3
                wrdSel.Style = -4
            Case 4
                wrdSel.Style = -5
            Case Else
                wrdSel.Style = -1
        End Select

    End Sub
    Public Sub TypeFormattedText(ByVal bold As Boolean, ByVal italic As Boolean, ByVal size As Integer, ByVal text As String)

        ' The size stays on the selection for all later text; the three-argument overload keeps
        ' whatever size is current.
        wrdSel.Font.Size = size

        TypeFormattedText(bold, italic, text)

    End Sub

    Public Sub TypeFormattedText(ByVal bold As Boolean, ByVal italic As Boolean, ByVal text As String)

        SetFontEmphasis(bold, italic)
        wrdSel.TypeText(text)

    End Sub


    'Sets the font style to be according to the level, types the text,
    'then resets the style to default.
    Public Sub TypeStyledText(ByVal level As Integer, ByVal text As String)

        SetFontStyle(level)
        wrdSel.TypeText(text & vbNewLine)
        ' The reset keeps the text typed next from inheriting the heading style.
        SetFontStyle(0)

    End Sub

    'Call a StreamReader which reads the input file.
    'Collect the lines from the file, storing them in lines, until it runs out of lines to read 
    'before the "last page" indicated by succesive "-" characters. Return the number of lines read
    Public Function ReadLines(ByRef lines As ArrayList) As Integer

        Dim fileLine As String
        Dim lineCnt As Integer : lineCnt = 0

        'When the string in the reader reaches the end of the file (value -1), stop reading
        While fileRdr.Peek <> -1

            fileLine = fileRdr.ReadLine()

            'stop at the page separator, ignore empty lines
            If fileLine.Contains(pageSeparator) Then
                Return lineCnt
            End If
            ' Only spaces are trimmed, so a line holding just a tab is kept.
            fileLine = fileLine.Trim(" ")

            If String.IsNullOrEmpty(fileLine) Then
            Else
                lines.Insert(lineCnt, fileLine)
                lineCnt += 1
            End If
        End While

        'The return value is used to indicate when to stop adding lines. The end of the file is the 
        'last possible instance of "end of adding lines", so returning lineCnt will suffice to prevent
        'over-adding.
        Return lineCnt

    End Function


    Public Function GetLinkRefs(ByRef linkLines As ArrayList) As Integer

        Dim i As Integer
        Dim fileLine As String
        Dim pos1 As Integer : Dim pos2 As Integer

        Dim lineCnt As Integer : lineCnt = ReadLines(linkLines)

        linkPaths = New ArrayList

        For i = 1 To lineCnt

            'cut off link label
            fileLine = linkLines(i - 1)
            ' This keeps the text between the first ":" and the first double quote, trimmed: '1:
            ' img\logo.png "Logo"' gives "img\logo.png". A line with no quote after its colon
            ' keeps its place with an empty path, so later links keep their numbers.
            pos1 = fileLine.IndexOf(":") + 1
            pos2 = fileLine.IndexOf(ControlChars.Quote)

            If pos2 > pos1 Then
                fileLine = fileLine.Substring(pos1, pos2 - pos1)
                fileLine = fileLine.Trim(" ")
                fileLine = fileLine.Trim(vbTab)
                linkPaths.Insert(i - 1, fileLine)
            Else
                linkPaths.Insert(i - 1, "")
            End If
        Next

        'Return the upper bound of the link list
        Return linkPaths.Count - 1

    End Function

    Public Sub ParseCmdLine()

        Dim cmdStr As String = Command()
        Dim fromLoc As Integer : fromLoc = cmdStr.IndexOf("from=") + 5
        Dim toLoc As Integer : toLoc = cmdStr.IndexOf("to=") + 3
        Dim poorLoc As Integer : poorLoc = cmdStr.IndexOf("poor=") + 5
        Dim showLoc As Integer : showLoc = cmdStr.IndexOf("show=") + 5
        Dim iArgLn As Integer
        Dim fromEnd As Integer
        Dim toEnd As Integer
        Dim poorEnd As Integer
        Dim area As String

        Dim contFile As String
        Dim savFile As String
        Dim transFile As String
        Dim show As String

        ' The from= value ends at the first ".txt" and poor= at the last, so the content file must
        ' be the first .txt in the command and the language file the last. The to= value ends at
        ' the last ".docx", or at ".doc" when "docx" never appears. show= takes the rest, so it
        ' must come last; only exactly "true" shows Word.
        fromEnd = cmdStr.IndexOf(".txt") + 4
        If cmdStr.Contains("docx") Then
            toEnd = cmdStr.LastIndexOf(".docx") + 5
        Else
            toEnd = cmdStr.LastIndexOf(".doc") + 4
        End If
        poorEnd = cmdStr.LastIndexOf(".txt") + 4

        contFile = cmdStr.Substring(fromLoc, cmdStr.Length - fromLoc - (cmdStr.Length - fromEnd))
        savFile = cmdStr.Substring(toLoc, cmdStr.Length - toLoc - (cmdStr.Length - toEnd))
        transFile = cmdStr.Substring(poorLoc, cmdStr.Length - poorLoc - (cmdStr.Length - poorEnd))
        show = cmdStr.Substring(showLoc)

        'To bring to Lower Argument path
        iArgLn = contFile.LastIndexOf(Path.DirectorySeparatorChar)
        ' rootDir keeps its trailing separator, so link and image paths are appended directly.
        area = Left(contFile, iArgLn + 1)

        'Set some variables
        rootDir = area
        contentFile = contFile
        saveToFile = savFile
        translationFile = transFile
        showApp = show.Equals("true")

    End Sub

    Public Sub Initialize()

        Try
            fileRdr = New StreamReader(contentFile, System.Text.Encoding.UTF8)
        Catch ex As UnauthorizedAccessException
        End Try

        ' Word is bound late and must be installed. All text is typed at the application's
        ' selection.
        wrdApp = CreateObject("Word.Application")
        wrdApp.Visible = (showApp)
        wrdDoc = wrdApp.Documents.Add()
        wrdSel = wrdApp.Selection

        'will be used to set the appropriate index of table object
        wrdTableCnt = 0

        pageSeparator = "- - - - - - - - - - - - - - - - - - - "

    End Sub

    Public Sub InitializeTranslation()

        Try

            Dim i As Integer
            Dim translate As New StreamReader(translationFile, System.Text.Encoding.UTF8)

            i = 0

            'When the string in the reader reaches the end of the file (value -1), stop reading
            While translate.Peek <> -1
                ' Blank lines are kept so each message keeps its position; the writers address it
                ' by index 0 to 12.
                Dim fileLine As String
                fileLine = translate.ReadLine()
                transLines.Insert(i, fileLine)
                i += 1
            End While
            translate.Close()

        Catch ex As UnauthorizedAccessException
        End Try

    End Sub

    Public Sub Finalize()

        'Update the tables of contents
        wrdDoc.GoTo(1, 2)
        ' Updating after all content is written makes the entries and page numbers reflect the
        ' finished document.
        wrdDoc.TablesOfContents(1).Update()
        wrdDoc.TablesOfContents(1).UpdatePageNumbers()

        'Save the document
        wrdDoc.SaveAs(saveToFile)

        ' When shown, Word stays open with the result.
        If showApp = False Then
            wrdApp.Quit()
        End If

    End Sub

End Module
