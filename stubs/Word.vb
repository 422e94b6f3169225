' A stand-in for Microsoft Word, for machines that lack it: only the members that src/RprtGen.vb
' calls. It keeps the document in memory and SaveAs writes it as plain text, one line an item.

Namespace Word

    Public Class Application
        Public Property Visible As Boolean
        Public ReadOnly Property Documents As New Documents(Me)
        Public ReadOnly Property Selection As Selection

        Friend Sub Open(doc As Document)
            _Selection = doc.Selection
        End Sub

        Public Function InchesToPoints(inches As Single) As Single
            Return inches * 72
        End Function

        Public Sub Quit()
            _Selection = Nothing
        End Sub
    End Class

    Public Class Documents
        Private ReadOnly app As Application

        Friend Sub New(app As Application)
            Me.app = app
        End Sub

        Public Function Add() As Document
            Dim doc As New Document(app)
            app.Open(doc)
            Return doc
        End Function
    End Class

    Public Class Document
        Friend Const PageBreak As String = "--- page break ---"
        Friend ReadOnly App As Application
        Friend ReadOnly Items As New List(Of Object)
        Friend Current As Paragraph
        Friend ReadOnly Selection As Selection
        Public ReadOnly Property Tables As New Tables
        Public ReadOnly Property TablesOfContents As New TablesOfContents

        Friend Sub New(app As Application)
            Me.App = app
            Selection = New Selection(Me)
            Current = New Paragraph(Selection)
        End Sub

        ' What stands in the document: every item, and the current paragraph if it holds anything.
        Friend Function Written() As List(Of Object)
            Dim all As New List(Of Object)(Items)
            If Current.Items.Count > 0 Then all.Add(Current)
            Return all
        End Function

        ' A page break, a table or a table of contents goes after what is there.
        Friend Sub Append(item As Object)
            If Current.Items.Count > 0 Then EndParagraph()
            Items.Add(item)
        End Sub

        Friend Sub EndParagraph()
            Items.Add(Current)
            Current = New Paragraph(Selection)
        End Sub

        ''' <summary>
        ''' Does nothing and returns nothing in this stub, whereas Word's Document.GoTo returns a
        ''' Range at the place asked for.
        ''' </summary>
        Public Sub [GoTo](What As Object, Which As Object)
        End Sub

        Public Sub SaveAs(FileName As Object)
            Dim text As New StringBuilder
            For Each item In Written()
                text.Append(item.ToString()).Append(vbLf)
            Next
            Dim saved As String = text.ToString()
            File.WriteAllText(FileName, saved, New UTF8Encoding(False))
            ' Visible only makes this stub echo the saved text to standard output, whereas in Word
            ' it shows the application window.
            If App.Visible Then Console.Write(saved)
        End Sub
    End Class

    ' Word's collections count from 1.
    Public Class Collection(Of T)
        Friend ReadOnly List As New List(Of T)

        Default Public ReadOnly Property Item(index As Integer) As T
            Get
                Return List(index - 1)
            End Get
        End Property

        ' A new table or table of contents goes after what is there.
        Protected Function Place(made As T, Range As Selection) As T
            List.Add(made)
            Range.Doc.Append(made)
            Return made
        End Function
    End Class

    Public Class Tables
        Inherits Collection(Of Table)

        Public Function Add(Range As Selection, NumRows As Integer, NumColumns As Integer) As Table
            Return Place(New Table(NumRows, NumColumns), Range)
        End Function
    End Class

    Public Class TablesOfContents
        Inherits Collection(Of TableOfContents)

        Public Function Add(Range As Selection, Optional UseHeadingStyles As Object = Nothing,
                            Optional UpperHeadingLevel As Object = Nothing, Optional LowerHeadingLevel As Object = Nothing,
                            Optional UseFields As Object = Nothing, Optional TableID As Object = Nothing,
                            Optional RightAlignPageNumbers As Object = Nothing, Optional IncludePageNumbers As Object = Nothing,
                            Optional AddedStyles As Object = Nothing, Optional UseHyperlinks As Object = Nothing,
                            Optional HidePageNumbersInWeb As Object = Nothing, Optional UseOutlineLevels As Object = Nothing) As TableOfContents
            ' Every argument but Range is ignored, so Update always lists Heading 1 to 4, whereas
            ' Word honours UpperHeadingLevel, LowerHeadingLevel and the other options.
            Return Place(New TableOfContents(Range.Doc), Range)
        End Function
    End Class

    ' The insertion point, always at the end of the document. It also serves as its Range,
    ' ParagraphFormat and InlineShapes.
    Public Class Selection
        Friend ReadOnly Doc As Document
        Public ReadOnly Property Font As New Font
        Private styleId As Integer = -1
        Private align As Integer = 0

        Friend Sub New(doc As Document)
            Me.Doc = doc
        End Sub

        Public Property Style As Object
            Get
                Return styleId
            End Get
            Set(value As Object)
                ' The value is converted to Integer, so only a built-in style number works here;
                ' Word also accepts a style name.
                styleId = value
                Doc.Current.Style = value
            End Set
        End Property

        Public Property Alignment As Integer
            Get
                Return align
            End Get
            Set(value As Integer)
                align = value
                Doc.Current.Alignment = value
            End Set
        End Property

        Public ReadOnly Property ParagraphFormat As Selection
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Range As Selection
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property InlineShapes As Selection
            Get
                Return Me
            End Get
        End Property

        Friend Sub NewParagraph(p As Paragraph)
            p.Style = styleId
            p.Alignment = align
        End Sub

        Public Sub TypeText(Text As String)
            Dim lines() As String = Text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(vbLf)
            For n As Integer = 0 To lines.Length - 1
                If n > 0 Then Doc.EndParagraph()
                If lines(n).Length > 0 Then Doc.Current.Items.Add(New Run(lines(n), Font))
            Next
        End Sub

        Public Sub TypeParagraph()
            Doc.EndParagraph()
        End Sub

        Public Sub InsertBreak()
            Doc.Append(Document.PageBreak)
        End Sub

        ''' <summary>
        ''' Does nothing here because the insertion point never leaves the end, whereas Word's
        ''' Selection.GoTo moves the selection to the item asked for.
        ''' </summary>
        Public Sub [GoTo](What As Object, Which As Object)
        End Sub

        Public Function AddPicture(FileName As String, Optional LinkToFile As Object = Nothing,
                                   Optional SaveWithDocument As Object = Nothing) As InlineShape
            Dim shape As New InlineShape("picture", FileName)
            Using png As Stream = File.OpenRead(FileName)
                Dim head(23) As Byte
                png.Read(head, 0, 24)
                ' Only PNG files are read, and LinkToFile and SaveWithDocument are ignored; Word
                ' also inserts JPEG, GIF, BMP and other formats.
                If head(1) <> AscW("P"c) Or head(2) <> AscW("N"c) Or head(3) <> AscW("G"c) Then
                    Throw New NotSupportedException("The picture format of " & FileName & " is not supported: " & Path.GetExtension(FileName))
                End If
                ' The PNG header holds the width and height in pixels, big-endian, 96 to the inch.
                Dim points = Function(at As Integer) ((CInt(head(at)) << 24) Or (CInt(head(at + 1)) << 16) Or (CInt(head(at + 2)) << 8) Or head(at + 3)) * 0.75
                shape.Width = points(16)
                shape.Height = points(20)
            End Using
            Doc.Current.Items.Add(shape)
            Return shape
        End Function

        ' The stand-in cannot draw another program's object, so it has no size.
        Public Function AddOLEObject(Optional ClassType As Object = Nothing, Optional FileName As Object = Nothing,
                                     Optional LinkToFile As Object = Nothing, Optional DisplayAsIcon As Object = Nothing,
                                     Optional IconFileName As Object = Nothing, Optional IconIndex As Object = Nothing,
                                     Optional IconLabel As Object = Nothing, Optional Range As Object = Nothing) As InlineShape
            Dim shape As New InlineShape("object", FileName)
            Doc.Current.Items.Add(shape)
            Return shape
        End Function
    End Class

    Public Class Font
        Public Property Size As Single = 12
        Public Property Bold As Boolean
        Public Property Italic As Boolean
    End Class

    Friend Class Run
        ReadOnly Text As String
        ReadOnly Bold, Italic As Boolean
        ReadOnly Size As Single

        Friend Sub New(text As String, font As Font)
            Me.Text = text
            Bold = font.Bold
            Italic = font.Italic
            Size = font.Size
        End Sub

        Public Overrides Function ToString() As String
            Dim s As String = Text
            If Italic Then s = "_" & s & "_"
            If Bold Then s = "**" & s & "**"
            If Size <> 12 Then s = "{" & Size & "pt}" & s
            Return s
        End Function
    End Class

    ' A picture keeps its aspect ratio when one side is set.
    Public Class InlineShape
        ReadOnly Kind As String
        ReadOnly FileName As String
        Private w, h As Single

        Friend Sub New(kind As String, fileName As String)
            Me.Kind = kind
            Me.FileName = fileName
        End Sub

        Public Property Width As Single
            Get
                Return w
            End Get
            Set(value As Single)
                If w > 0 Then h = h * value / w
                w = value
            End Set
        End Property

        Public Property Height As Single
            Get
                Return h
            End Get
            Set(value As Single)
                If h > 0 Then w = w * value / h
                h = value
            End Set
        End Property

        Public Overrides Function ToString() As String
            If Kind = "object" Then Return "[object " & FileName & "]"
            Return "[picture " & FileName & " " & Math.Round(w) & "x" & Math.Round(h) & "pt]"
        End Function
    End Class

    Friend Class Paragraph
        Friend Style As Integer
        Friend Alignment As Integer
        Friend ReadOnly Items As New List(Of Object)

        Friend Sub New(sel As Selection)
            sel.NewParagraph(Me)
        End Sub

        Friend ReadOnly Property Text As String
            Get
                Return String.Concat(Items.ToArray())
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim name As String = If(Style = -1, "Normal", "Heading " & (-1 - Style))
            If Alignment = 1 Then name &= " (centred)"
            Return name & ": " & Text
        End Function
    End Class

    Public Class Table
        Private ReadOnly rowList As New List(Of Row)
        ''' <summary>
        ''' AllowAutoFit and Enable are only stored and never reach the saved text, whereas in Word
        ''' they let the table resize and draw its borders.
        ''' </summary>
        Public Property AllowAutoFit As Boolean
        Public Property Enable As Boolean

        Friend Sub New(numRows As Integer, numColumns As Integer)
            For r As Integer = 1 To numRows
                rowList.Add(New Row(numColumns))
            Next
        End Sub

        Public ReadOnly Property Borders As Table
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Rows(index As Integer) As Row
            Get
                Return rowList(index - 1)
            End Get
        End Property

        Public Function Cell(Row As Integer, Column As Integer) As Cell
            Return rowList(Row - 1).Items(Column - 1)
        End Function

        Public Overrides Function ToString() As String
            Return String.Join(Of Row)(vbLf, rowList)
        End Function
    End Class

    ' A table row; it also serves as its Cells, their Shading and the row's Range.
    Public Class Row
        Friend ReadOnly Items As New List(Of Cell)
        Private shaded As Boolean

        Friend Sub New(numColumns As Integer)
            For c As Integer = 1 To numColumns
                Items.Add(New Cell)
            Next
        End Sub

        Public ReadOnly Property Cells As Row
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Shading As Row
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Range As Row
            Get
                Return Me
            End Get
        End Property

        Public WriteOnly Property BackgroundPatternColorIndex As Integer
            Set(value As Integer)
                ' Any nonzero colour index only marks the row as shaded; Word applies the colour
                ' itself.
                shaded = value <> 0
            End Set
        End Property

        Public WriteOnly Property Bold As Boolean
            Set(value As Boolean)
                ' Only the cells' fonts change, so text already inserted keeps its weight, whereas
                ' Word's Range.Bold also bolds text already in the row.
                For Each c In Items
                    c.Font.Bold = value
                Next
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return "| " & String.Join(Of Cell)(" | ", Items) & " |" & If(shaded, " (shaded)", "")
        End Function
    End Class

    ' A table cell; it also serves as its Range.
    Public Class Cell
        Public ReadOnly Property Font As New Font
        Private ReadOnly runs As New List(Of Run)

        Public ReadOnly Property Range As Cell
            Get
                Return Me
            End Get
        End Property

        Public Sub InsertAfter(Text As String)
            runs.Add(New Run(Text, Font))
        End Sub

        Public Overrides Function ToString() As String
            Return String.Concat(Of Run)(runs)
        End Function
    End Class

    Public Class TableOfContents
        Private ReadOnly doc As Document
        Private ReadOnly entries As New List(Of String)

        Friend Sub New(doc As Document)
            Me.doc = doc
        End Sub

        ' Lists every Heading 1 to 4 paragraph with its page: 1 + the page breaks before it.
        Public Sub Update()
            Dim page As Integer = 1
            entries.Clear()
            For Each item In doc.Written()
                ' Pages are counted from explicit breaks alone; Word paginates by layout, so long
                ' text can push a heading onto a later page.
                If item.Equals(Document.PageBreak) Then page += 1
                Dim p As Paragraph = TryCast(item, Paragraph)
                If p IsNot Nothing AndAlso p.Style < -1 Then
                    entries.Add("TOC: " & New String(" "c, 2 * (-2 - p.Style)) & p.Text & " ... " & page)
                End If
            Next
        End Sub

        Public Sub UpdatePageNumbers()
            Update()
        End Sub

        Public Overrides Function ToString() As String
            Return String.Join(vbLf, entries.ToArray())
        End Function
    End Class

End Namespace
